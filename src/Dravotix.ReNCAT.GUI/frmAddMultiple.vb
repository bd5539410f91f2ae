''' <summary>
''' Dialog that asks how many items to add. The caller passes a plural noun for the labels, may set
''' NumberToAdd before showing the form, and reads NumberToAdd after it closes. Add gives the
''' entered count and Cancel gives 0. Key and paste filtering reject decimal points and clipboard
''' text that is not all digits.
''' </summary>
Public Class frmAddMultiple

    Public Property NumberToAdd As Integer = 5

#Region "New"

    Public Sub New(ByVal entity_name_plural As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Nothing or an empty string falls back to "Rows", so the title becomes "Add Multiple
        ' Rows".
        If String.IsNullOrEmpty(entity_name_plural) Then entity_name_plural = "Rows"

        GroupBox1.Text = String.Format("Number of {0} to Add", entity_name_plural)
        Text = "Add Multiple " & entity_name_plural
    End Sub

#End Region 'New

#Region "Methods"

    Private Sub frmAddMultiple_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BackColor = ProfessionalColors.ToolStripGradientBegin
        ' This runs at Load, after the caller could set NumberToAdd. Selecting the whole text lets
        ' the first keystroke replace the default 5.
        nudValue.Text = NumberToAdd.ToString
        nudValue.Select(0, nudValue.Text.Length)
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Returning True swallows the paste when any character is not a digit, so "12a" or "-3" is
        ' dropped while "42" goes on to the default handler.
        If ((keyData = (Keys.Shift Or Keys.Insert)) OrElse (keyData = (Keys.Control Or Keys.V))) Then
            Dim data As IDataObject = Clipboard.GetDataObject
            If (data Is Nothing) Then Return MyBase.ProcessCmdKey(msg, keyData)

            Dim s As String = data.GetData(DataFormats.StringFormat, True)
            If (s = String.Empty) Then Return MyBase.ProcessCmdKey(msg, keyData)

            For Each chr As Char In s
                If (Not Char.IsNumber(chr)) Then Return True
            Next
        End If

        '== Let Windows Perform Default Processing of Key.
        Return MyBase.ProcessCmdKey(msg, keyData)

    End Function

    Private Sub HandleKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles nudValue.KeyPress
        If (e.KeyChar = "."c) Then e.Handled = True
    End Sub

    Private Sub btAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAdd.Click
        ' Integer.Parse throws on empty or out-of-range text. Closing by other means leaves
        ' NumberToAdd unchanged.
        NumberToAdd = Integer.Parse(nudValue.Text)
        Close()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        ' A result of 0 tells the caller to add nothing.
        NumberToAdd = 0
        Close()

    End Sub

#End Region 'Methods

End Class
