Public Class Utilerias


    'CREA UN RETARDO DE CADA MILISEGUNDO ESPECIFICADO EN EL PARAMETRO
    Public Sub Sleep(ByVal Milisegundos As Short)
        ' Blocks the calling thread, so a form waiting on it stops responding.
        System.Threading.Thread.Sleep(Milisegundos)
    End Sub

End Class
