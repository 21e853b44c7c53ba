' Shows the modules table as a checkable TreeView and converts between that tree and a string of
' "S"/"N" characters. Rows nest by their Nivel column in Modulo order, and each node's Tag holds
' the row's Acceso value, the 1-based position of its character. CargarModulos builds and checks
' the tree, NodoCheck keeps checks consistent as the user clicks, and CadenaModulos writes them
' back.
Imports System.Data.Odbc
Public Class TreeModulos

    ''' <summary>
    ''' Scans the rows after the parent's Modulo in order. Rows exactly one level deeper become
    ''' children, and each child recurses with its own query to collect its own children. Deeper
    ''' rows are left to those calls, and the first row back at the parent's level ends the scan.
    ''' </summary>
    Private Sub AgregaHijos(ByVal deBdD As BasesDD, ByVal NodoPadre As TreeNode, ByRef rst As OdbcDataReader, ByVal stModulos As String, _
    ByVal cnnBdD As OdbcConnection)
        Dim byNivel As Byte = rst("Nivel")
        Dim rstA As OdbcDataReader = Nothing

        If deBdD.AbrirConsulta(rstA, cnnBdD, "modulos WHERE Modulo>" & rst("Modulo").ToString & " ORDER BY Modulo", "*") Then
            While rstA.Read
                If rstA("Nivel") = byNivel Then
                    Exit While
                ElseIf rstA("Nivel") = byNivel + 1 Then
                    Dim shIdModulo As Short = Val(rstA("Acceso"))
                    NodoPadre.Nodes.Add(rstA("Nombre"))
                    NodoPadre.Nodes(NodoPadre.GetNodeCount(False) - 1).Tag = shIdModulo
                    ' Example: with stModulos "SNS", a node whose Acceso is 2 reads "N" and starts
                    ' unchecked; an Acceso past the string's end reads an empty string and is also
                    ' unchecked.
                    NodoPadre.Nodes(NodoPadre.GetNodeCount(False) - 1).Checked = (Mid(stModulos, shIdModulo, 1) = "S")
                    AgregaHijos(deBdD, NodoPadre.Nodes(NodoPadre.GetNodeCount(False) - 1), rstA, stModulos, cnnBdD)
                End If
            End While
        End If
        rstA.Close()
    End Sub

    ''' <summary>
    ''' Sets Checked on every descendant, depth-first, not only on direct children.
    ''' </summary>
    Private Sub MarcaDesmarcaHijos(ByVal NodoPadre As TreeNode, ByVal blValor As Boolean)
        Dim shHijo As Short

        For shHijo = 0 To NodoPadre.GetNodeCount(False) - 1
            NodoPadre.Nodes(shHijo).Checked = blValor
            If NodoPadre.Nodes(shHijo).GetNodeCount(False) > 0 Then
                MarcaDesmarcaHijos(NodoPadre.Nodes(shHijo), blValor)
            End If
        Next
    End Sub

    Private Sub MarcarDesmarcar(ByVal Nodo As TreeNode, ByVal blValor As Boolean)
        If Nodo.GetNodeCount(False) > 0 Then
            MarcaDesmarcaHijos(Nodo, blValor)
        End If
    End Sub

    Private Sub NodosHijos(ByVal NodoPadre As TreeNode, ByVal blPadreChecado As Boolean, ByRef stModulos As String)
        Dim shHijo As Short
        ' The For limit is fixed when the loop starts, so reusing shPosModulo below does not
        ' change the count.
        Dim shPosModulo As Short = (NodoPadre.GetNodeCount(False) - 1)

        For shHijo = 0 To shPosModulo
            shPosModulo = Val(NodoPadre.Nodes(shHijo).Tag)
            ' A child gets "S" only when its whole parent chain is checked and it is itself
            ' checked; under an unchecked parent every descendant is written "N" whatever its own
            ' box shows.
            Mid$(stModulos, shPosModulo, 1) = IIf(blPadreChecado, IIf(NodoPadre.Nodes(shHijo).Checked, "S", "N"), "N")

            If NodoPadre.Nodes(shHijo).GetNodeCount(False) > 0 Then
                NodosHijos(NodoPadre.Nodes(shHijo), IIf(blPadreChecado, NodoPadre.Nodes(shHijo).Checked, False), stModulos)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works on its own copy of stModulos, so positions with no node keep their old character and
    ''' the caller must use the returned string.
    ''' </summary>
    Public Function CadenaModulos(ByVal trvModulos As TreeView, ByVal stModulos As String) As String
        Dim shNodo As Short
        Dim shNumModulo As Short = (trvModulos.Nodes.Count - 1)

        For shNodo = 0 To shNumModulo
            shNumModulo = Val(trvModulos.Nodes(shNodo).Tag)
            Mid$(stModulos, shNumModulo, 1) = IIf(trvModulos.Nodes(shNodo).Checked, "S", "N")
            If trvModulos.Nodes(shNodo).GetNodeCount(False) > 0 Then
                NodosHijos(trvModulos.Nodes(shNodo), trvModulos.Nodes(shNodo).Checked, stModulos)
            End If
        Next

        Return stModulos
    End Function

    Public Sub CargarModulos(ByVal trvAccesos As TreeView, ByVal stListaModulos As String, _
    ByVal deBdD As BasesDD)
        ' Index of the last root added, which stays valid because the tree is cleared before the
        ' first Add.
        Dim shIndice As Short = -1
        Dim cnnBdD As New OdbcConnection

        With trvAccesos
            If deBdD.AbrirBdD(cnnBdD, deBdD, Nothing, True) Then
                Dim rst As OdbcDataReader = Nothing
                If deBdD.AbrirConsulta(rst, cnnBdD, "modulos WHERE Nivel=1 ORDER BY Modulo", "*") Then
                    .Nodes.Clear()

                    Do While (rst.Read())
                        Dim shIdModulo As Short = Val(rst("Acceso"))
                        shIndice += 1
                        .Nodes.Add(rst("Nombre"))
                        .Nodes(shIndice).Tag = shIdModulo
                        .Nodes(shIndice).Checked = (Mid(stListaModulos, shIdModulo, 1) = "S")
                        ' Passing the root's reader lets AgregaHijos start its scan just after
                        ' this row's Modulo.
                        AgregaHijos(deBdD, .Nodes(shIndice), rst, stListaModulos, cnnBdD)
                    Loop
                    .ExpandAll()
                End If
            End If

            ' Runs whether or not the connection or query opened.
            deBdD.CerrarBdD(cnnBdD)
        End With
    End Sub

    ' Procesa la opcion del check
    Public Sub NodoCheck(ByVal e As TreeViewEventArgs, ByVal trvAccesos As TreeView, ByRef stListaModulos As String)
        If e.Node.Checked Then ' Si es un nodo chequeado
            If Not e.Node.Parent Is Nothing Then ' Hay nodo padre?
                ' Si el padre está desacticado, no permitir activarlo
                If Not e.Node.Parent.Checked Then
                    Beep()
                    e.Node.Checked = False ' Desactivar selección de nodo actual
                Else ' Si se activa el padre, activar o desativar "hijos" (nodos hijos)
                    MarcarDesmarcar(e.Node, True)
                End If
            Else
                MarcarDesmarcar(e.Node, True)
            End If
        Else ' Si se deselecciona, desactivar todos lo nodos "hijos" o "Padres"
            MarcarDesmarcar(e.Node, False)
        End If
    End Sub

End Class
