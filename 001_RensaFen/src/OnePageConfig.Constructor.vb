' Holds the form's public device-model string lists and its constructor, which builds the designer
' controls, plus a Dispose override that releases designer components before base cleanup.
Partial Public Class OnePageConfig
    Inherits System.Windows.Forms.Form

    '為 Windows Form 設計工具的必要項

    Public DataLockSupportDev() As String = _
     {"DC6688F2SPN",
      "DC6688F2STR",
      "DC6688FST",
      "DC6688F2SER",
      "DC6388F30",
      "DC6688FSE",
      "DC6688FSX",
      "DC6688FLB",
      "DC6688FSB"}

    Public DC6088DeviceList() As String = {"DC6088F5"}

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit Dispose, not from the finalizer.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' In Finally so base cleanup still runs if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
