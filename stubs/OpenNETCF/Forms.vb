' Stand-in for the device's OpenNETCF library (OpenNETCF.Windows.Forms): GroupBox is WinForms' own,
' and BatteryLife draws the battery bar at TPWR_BATTERY percent (255, unknown, when it is unset).
Namespace OpenNETCF.Windows.Forms

    Public Class GroupBox
        Inherits System.Windows.Forms.GroupBox
    End Class

    Public Class PowerStatus
        Public ReadOnly Property BatteryLifePercent() As Byte
            Get
                Dim text As String = Environment.GetEnvironmentVariable("TPWR_BATTERY")
                If text = "" Then Return 255
                Return CByte(text)
            End Get
        End Property
    End Class

    Public Class BatteryLife
        Inherits System.Windows.Forms.Control

        Public PercentageBarColor As System.Drawing.Color
        Public ReadOnly PowerStatus As New PowerStatus

        ' Paint handlers run first, so a colour they set is the one drawn.
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            Dim percent As Integer = Math.Min(CInt(PowerStatus.BatteryLifePercent), 100)
            Using brush As New System.Drawing.SolidBrush(PercentageBarColor), pen As New System.Drawing.Pen(ForeColor)
                e.Graphics.FillRectangle(brush, 0, 0, (Width - 1) * percent \ 100, Height - 1)
                e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1)
            End Using
        End Sub
    End Class

End Namespace
