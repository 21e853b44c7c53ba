Imports System.Data.Odbc
Public Class TreeModulos

    ''' <summary>
    ''' Needs modules in Modulo order laid out depth first. Rows one level deeper become children,
    ''' deeper rows are left to the recursion, and the first row back at this level ends the branch.
    ''' </summary>
    Private Sub AgregaHijos(ByVal deBdD As BasesDD, ByVal NodoPadre As TreeNode, ByRef rst As OdbcDataReader, ByVal stModulos As String, _
    ByVal cnnBdD As OdbcConnection)
        Dim blNivel As Byte = rst("Nivel")
        Dim stModuloPadre As Short = rst("Modulo")
        Dim rstA As OdbcDataReader = Nothing

        If deBdD.AbrirConsulta(rstA, cnnBdD, "modulos WHERE Modulo>" & rst("Modulo").ToString & " ORDER BY Modulo", "*") Then
            While rstA.Read
                If rstA("Nivel") = blNivel Then
                    Exit While
                ElseIf rstA("Nivel") = blNivel + 1 Then
                    Dim stIdModulo As Short = Val(rstA("Acceso"))
                    NodoPadre.Nodes.Add(rstA("Nombre"))
                    NodoPadre.Nodes(NodoPadre.GetNodeCount(False) - 1).Tag = stIdModulo
                    ' Position Acceso in stModulos holds "S" or "N"; a position past the end
                    ' leaves the node unchecked.
                    NodoPadre.Nodes(NodoPadre.GetNodeCount(False) - 1).Checked = (Mid(stModulos, stIdModulo, 1) = "S")
                    AgregaHijos(deBdD, NodoPadre.Nodes(NodoPadre.GetNodeCount(False) - 1), rstA, stModulos, cnnBdD)
                End If
            End While
        End If
        rstA.Close()
    End Sub

    Private Sub MarcaDesmarcaHijos(ByVal NodoPadre As TreeNode, ByVal blValor As Boolean)
        Dim stIdModulo As Short

        For stIdModulo = 0 To NodoPadre.GetNodeCount(False) - 1
            NodoPadre.Nodes(stIdModulo).Checked = blValor
            If NodoPadre.Nodes(stIdModulo).GetNodeCount(False) > 0 Then
                MarcaDesmarcaHijos(NodoPadre.Nodes(stIdModulo), blValor)
            End If
        Next
    End Sub

    Private Sub MarcarDesmarcar(ByVal Nodo As TreeNode, ByVal blValor As Boolean)
        If Nodo.GetNodeCount(False) > 0 Then
            MarcaDesmarcaHijos(Nodo, blValor)
        End If
    End Sub

    ''' <summary>
    ''' A child is stored as "S" only when it and every ancestor are checked.
    ''' </summary>
    Private Sub NodosHijos(ByVal NodoPadre As TreeNode, ByVal blPadreChecado As Boolean, ByRef stModulos As String)
        Dim blHijo As Short
        ' The For limit is fixed when the loop starts, so reusing stPosModulo below does not
        ' change the count.
        Dim stPosModulo As Short = (NodoPadre.GetNodeCount(False) - 1)

        For blHijo = 0 To stPosModulo
            stPosModulo = Val(NodoPadre.Nodes(blHijo).Tag)
            ' Mid$ replaces one character in place, so stModulos must already reach the highest
            ' Acceso.
            Mid$(stModulos, stPosModulo, 1) = IIf(blPadreChecado, IIf(NodoPadre.Nodes(blHijo).Checked, "S", "N"), "N")

            If NodoPadre.Nodes(blHijo).GetNodeCount(False) > 0 Then
                NodosHijos(NodoPadre.Nodes(blHijo), IIf(blPadreChecado, NodoPadre.Nodes(blHijo).Checked, False), stModulos)
            End If
        Next
    End Sub

    ''' <summary>
    ''' stModulos is passed ByVal, so the caller gets the changes only through the returned string.
    ''' </summary>
    Public Function CadenaModulos(ByVal trvModulos As TreeView, ByVal stModulos As String) As String
        Dim blNodo As Short
        Dim stNumModulo As Short = (trvModulos.Nodes.Count - 1)

        For blNodo = 0 To stNumModulo
            stNumModulo = Val(trvModulos.Nodes(blNodo).Tag)
            Mid$(stModulos, stNumModulo, 1) = IIf(trvModulos.Nodes(blNodo).Checked, "S", "N")
            If trvModulos.Nodes(blNodo).GetNodeCount(False) > 0 Then
                NodosHijos(trvModulos.Nodes(blNodo), trvModulos.Nodes(blNodo).Checked, stModulos)
            End If
        Next

        Return stModulos
    End Function

    Public Sub CargarModulos(ByVal trvAccesos As TreeView, ByVal stListaModulos As String, _
    ByVal deBdD As BasesDD)
        Dim blIndice As Short = -1
        Dim cnnBdD As New OdbcConnection

        With trvAccesos
            If deBdD.AbrirBdD(cnnBdD, deBdD, Nothing, True) Then
                Dim rst As OdbcDataReader = Nothing
                If deBdD.AbrirConsulta(rst, cnnBdD, "modulos WHERE Nivel=1 ORDER BY Modulo", "*") Then
                    ' The tree is cleared only when the query opens, and nodes are rebuilt in
                    ' Modulo order.
                    .Nodes.Clear()

                    Do While (rst.Read())
                        Dim stIdModulo As Short = Val(rst("Acceso"))
                        blIndice += 1
                        .Nodes.Add(rst("Nombre"))
                        .Nodes(blIndice).Tag = stIdModulo
                        .Nodes(blIndice).Checked = (Mid(stListaModulos, stIdModulo, 1) = "S")
                        AgregaHijos(deBdD, .Nodes(blIndice), rst, stListaModulos, cnnBdD)
                    Loop
                    .ExpandAll()
                End If
            End If

            deBdD.CerrarBdD(cnnBdD)
        End With
    End Sub

    ' Procesa la opcion del check
    Public Sub NodoCheck(ByVal e As TreeViewEventArgs, ByVal trvAccesos As TreeView, ByRef stListaModulos As String)
        ' A child cannot be checked while its parent is unchecked. Checking cascades to all
        ' descendants.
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
            ' Unchecking clears only the descendants, and ancestors keep their state.
            MarcarDesmarcar(e.Node, False)
        End If
    End Sub

End Class
