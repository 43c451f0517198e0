' Stand-in for the VB6 compatibility library (not on these machines): only the members the program
' calls.
Namespace Microsoft.VisualBasic.Compatibility

    Public Module VB6

        Public Enum FormShowConstants
            Modeless = 0
            Modal = 1
        End Enum

        ''' <summary>
        ''' A list entry that carries an ItemData number beside its text.
        ''' </summary>
        Private Class ListBoxItem
            Public ItemString As String
            Public ItemData As Integer
            Public Overrides Function ToString() As String
                Return ItemString
            End Function
        End Class

        ''' <summary>
        ''' The application's folder, without a closing separator.
        ''' </summary>
        Public Function GetPath() As String
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        End Function

        Public Sub ShowForm(ByVal Form As System.Windows.Forms.Form, Optional ByVal Modal As FormShowConstants = FormShowConstants.Modeless, Optional ByVal OwnerForm As System.Windows.Forms.Form = Nothing)
            If Modal = FormShowConstants.Modal Then
                Form.ShowDialog(OwnerForm)
            Else
                Form.Show(OwnerForm)
            End If
        End Sub

        Public Function GetItemString(ByVal List As System.Windows.Forms.ComboBox, ByVal Index As Integer) As String
            Return List.Items(Index).ToString()
        End Function

        Public Sub SetItemString(ByVal List As System.Windows.Forms.ComboBox, ByVal Index As Integer, ByVal Text As String)
            Dim Item As New ListBoxItem
            Item.ItemString = Text
            Item.ItemData = GetItemData(List, Index)
            List.Items(Index) = Item
        End Sub

        Public Function GetItemData(ByVal List As System.Windows.Forms.ComboBox, ByVal Index As Integer) As Integer
            If TypeOf List.Items(Index) Is ListBoxItem Then Return CType(List.Items(Index), ListBoxItem).ItemData
            Return 0
        End Function

        Public Sub SetItemData(ByVal List As System.Windows.Forms.ComboBox, ByVal Index As Integer, ByVal ItemData As Integer)
            Dim Item As New ListBoxItem
            Item.ItemString = GetItemString(List, Index)
            Item.ItemData = ItemData
            List.Items(Index) = Item
        End Sub

        ''' <summary>
        ''' Accepts only a style string, while the library's VB6.Format also takes first-day-of-week
        ''' and first-week-of-year arguments; here Strings.Format always runs with its own defaults
        ''' for those.
        ''' </summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

    End Module

End Namespace
