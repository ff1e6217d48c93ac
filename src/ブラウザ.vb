''' <summary>ブラウザ: the window that MainForm1.保存先bt_Click shows.</summary>
Public Class ブラウザ
    Inherits System.Windows.Forms.Form
End Class
