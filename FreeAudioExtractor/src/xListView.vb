Namespace xListView
    ''' <summary>
    ''' A ListView that also raises Scroll when its rows scroll.
    ''' </summary>
    Public Class listViewx
        Inherits ListView

        Private Const WM_HSCROLL As Integer = &H114
        Private Const WM_VSCROLL As Integer = &H115

        Public Event Scroll As EventHandler

        Protected Overrides Sub WndProc(ByRef m As Message)
            MyBase.WndProc(m)
            If m.Msg = WM_HSCROLL Or m.Msg = WM_VSCROLL Then RaiseEvent Scroll(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Where the ListView draws its own scroll bars (Mono), their moves raise Scroll too.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            For Each field As Reflection.FieldInfo In GetType(ListView).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                If GetType(ScrollBar).IsAssignableFrom(field.FieldType) AndAlso field.GetValue(Me) IsNot Nothing Then
                    AddHandler CType(field.GetValue(Me), ScrollBar).ValueChanged, Sub(s As Object, ev As EventArgs) RaiseEvent Scroll(Me, EventArgs.Empty)
                End If
            Next
        End Sub
    End Class
End Namespace
