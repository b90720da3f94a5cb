Option Strict On
Option Explicit On 
#Region "Scaling"
''' <summary>
''' Scales forms and controls to the primary screen relative to 1280 x 1024.
''' </summary>
Friend Class ScreenScale

    Private Const X_RESOLUTION As Int16 = 1280             'This is your devepolment screen resolution
    Private Const Y_RESOLUTION As Int16 = 1024             'This is your devepolment screen resolution
    Public X As Double
    Public Y As Double


    Sub SetDeviceIndependentWindow(ByVal ParamArray FormNamen() As Form)
        Dim deltah As Int32
        Dim altesHoehe As Int32
        Dim altesBreite As Int32
        Dim deltabreite As Int32
        ' At 1920 x 1080, X = 1.5 and Y ≈ 1.055, so aspect ratios change.
        X = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / X_RESOLUTION
        Y = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / Y_RESOLUTION
        'Do we really need to bother?
        If X = 1 And Y = 1 Then
            Exit Sub
        End If
        For Each Frm As Form In FormNamen
            'store original height and width to help with moving controls
            altesHoehe = Frm.Height
            altesBreite = Frm.Width
            'Now resize the form - controls are not resized yet
            Frm.Height = CInt(Frm.Height * Y)
            Frm.Width = CInt(Frm.Width * X)
            'Work out the deltas
            deltah = Frm.Height - altesHoehe
            deltabreite = Frm.Width - altesBreite
            'Center the form
            Frm.Left = Frm.Left - CInt(deltabreite / 2)
            Frm.Top = Frm.Top - CInt(deltah / 2)
            ' CtlLoop resizes each control and its direct children only; controls nested deeper
            ' keep their size.
            For Each ctl As Control In Frm.Controls
                Call CtlLoop(ctl)
            Next
        Next
    End Sub
    Sub CtlLoop(ByVal Ctl As Control)
        Call ControlResize(Ctl)
        If Ctl.HasChildren Then
            For Each Ctl1 As Control In Ctl.Controls
                Dim geerbt As Boolean = Ctl1.Font Is Ctl.Font
                Call ControlResize(Ctl1)
                ' A child that took its font from Ctl takes Ctl's scaled font again, not scaled twice.
                If geerbt Then Ctl1.ResetFont()
            Next
        End If
    End Sub
    Sub ControlResize(ByVal Ctl As Control)
        With Ctl
            Try
                ' Font size follows X only; a failure keeps the old font and the bounds are still
                ' scaled.
                .Font = New System.Drawing.Font(.Font.FontFamily, .Font.Size * CSng(X), .Font.Style, System.Drawing.GraphicsUnit.Point)
            Catch
            End Try
            'The .SetBounds(blah", blah, blah, blah) call below resizes all controls as if they are losely glued to the
            'top left corner. We must adjust the top and left properties so that everything stays w.r.t. the parents 
            .SetBounds(CInt(.Left * X), CInt(.Top * Y), CInt(.Width * X), CInt(.Height * Y))
        End With
    End Sub
End Class
#End Region
