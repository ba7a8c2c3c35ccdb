Imports Infragistics.Win.UltraWinEditors

Namespace Forms
''' <summary>
''' Well diagram of one location: a column of segments from the protective cover down to the base
''' backfill, each with its depth, unit and type fields. TabWellConstruction binds every field to
''' its table column. A click on any field is passed on as ControlClick (touch input).
''' </summary>
Public Class ucWellConstruction
    Inherits UserControl

    ''' <summary>
    ''' Raised from the click handler that the constructor attaches to every placed control. The
    ''' sender is the clicked field, not this user control, so handlers can tell which field was
    ''' touched.
    ''' </summary>
    Public Event ControlClick(sender As Object, e As MouseEventArgs)

    ''' <summary>
    ''' A standard ComboBox, unlike the other drop-downs. It sits alone on the first row and gets
    ''' the 130-pixel width given to every non-TextBox control.
    ''' </summary>
    Public ReadOnly cbSysLocCode As New ComboBox()
    ''' <summary>
    ''' The constructor sets both to DropDownList, so only listed entries can be chosen. They share
    ''' the second row.
    ''' </summary>
    Public ReadOnly cbDefaultUnitDepth As New UltraComboEditor(), cbDefaultUnitDiameter As New UltraComboEditor()
    ''' <summary>
    ''' TextBoxes are laid out 100 pixels wide, except txtComments at 420. Its Height of 60 also
    ''' sets the height of the last row.
    ''' </summary>
    Public ReadOnly txtTopOfCover As New TextBox(), txtSolidWellRiserTop As New TextBox(), txtSolidWellRiserDiameter As New TextBox(),
        txtBoreholeDiameter As New TextBox(), txtTopOfGrout As New TextBox(), txtTopOfSeal As New TextBox(), txtTopOfFilterPack As New TextBox(),
        txtTopOfScreen As New TextBox(), txtScreenSlotSize As New TextBox(), txtScreenDiameter As New TextBox(), txtBottomOfScreen As New TextBox(),
        txtBottomOfFilterPack As New TextBox(), txtBottomPipe As New TextBox(), txtTopOfBedrock As New TextBox(), txtBottomOfBoring As New TextBox(),
        txtComments As New TextBox() With {.Multiline = True, .Height = 60}
    ''' <summary>
    ''' Each unit or type editor is placed to the right of its TextBox on the same row, 130 pixels
    ''' wide.
    ''' </summary>
    Public ReadOnly cbTopOfCoverUnit As New UltraComboEditor(), cbProtectiveCoverType As New UltraComboEditor(), cbTopCapType As New UltraComboEditor(),
        cbSolidWellRiserTopUnit As New UltraComboEditor(), cbSolidWellRiserType As New UltraComboEditor(), cbSolidWellRiserDiameterUnit As New UltraComboEditor(),
        cbBoreholeDiameterUnit As New UltraComboEditor(), cbTopOfGroutUnit As New UltraComboEditor(), cbGroutType As New UltraComboEditor(),
        cbTopOfSealUnit As New UltraComboEditor(), cbSealType As New UltraComboEditor(), cbTopOfFilterPackUnit As New UltraComboEditor(),
        cbFilterType As New UltraComboEditor(), cbTopOfScreenUnit As New UltraComboEditor(), cbScreenType As New UltraComboEditor(),
        cbSlotType As New UltraComboEditor(), cbScreenSlotSizeUnit As New UltraComboEditor(), cbScreenDiameterUnit As New UltraComboEditor(),
        cbBottomOfScreenUnit As New UltraComboEditor(), cbBottomOfFilterPackUnit As New UltraComboEditor(), cbBottomPipeUnit As New UltraComboEditor(),
        cbBottomCapType As New UltraComboEditor(), cbSumpType As New UltraComboEditor(), cbTopOfBedrockUnit As New UltraComboEditor(),
        cbBottomOfBoringUnit As New UltraComboEditor(), cbBaseBackfill As New UltraComboEditor()

    Public Sub New()
        cbDefaultUnitDepth.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        cbDefaultUnitDiameter.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        ' Top edge of the current row, starting 10 pixels below the control's top.
        Dim y As Integer = 10
        ' In each inner array, element 0 is the label text and the remaining elements are controls
        ' placed left to right. The order of the arrays is the top-to-bottom order of rows.
        For Each segment As Object() In New Object()() {
            New Object() {"Location", cbSysLocCode},
            New Object() {"Default depth / diameter unit", cbDefaultUnitDepth, cbDefaultUnitDiameter},
            New Object() {"Top of protective cover", txtTopOfCover, cbTopOfCoverUnit, cbProtectiveCoverType},
            New Object() {"Top cap", cbTopCapType},
            New Object() {"Top of solid riser", txtSolidWellRiserTop, cbSolidWellRiserTopUnit, cbSolidWellRiserType},
            New Object() {"Riser diameter", txtSolidWellRiserDiameter, cbSolidWellRiserDiameterUnit},
            New Object() {"Borehole diameter", txtBoreholeDiameter, cbBoreholeDiameterUnit},
            New Object() {"Top of grout", txtTopOfGrout, cbTopOfGroutUnit, cbGroutType},
            New Object() {"Top of seal", txtTopOfSeal, cbTopOfSealUnit, cbSealType},
            New Object() {"Top of filter pack", txtTopOfFilterPack, cbTopOfFilterPackUnit, cbFilterType},
            New Object() {"Top of screen", txtTopOfScreen, cbTopOfScreenUnit, cbScreenType},
            New Object() {"Slot type / size", cbSlotType, txtScreenSlotSize, cbScreenSlotSizeUnit},
            New Object() {"Screen diameter", txtScreenDiameter, cbScreenDiameterUnit},
            New Object() {"Bottom of screen", txtBottomOfScreen, cbBottomOfScreenUnit},
            New Object() {"Bottom of filter pack", txtBottomOfFilterPack, cbBottomOfFilterPackUnit},
            New Object() {"Bottom of pipe / end cap", txtBottomPipe, cbBottomPipeUnit, cbBottomCapType},
            New Object() {"Sump", cbSumpType},
            New Object() {"Top of bedrock", txtTopOfBedrock, cbTopOfBedrockUnit},
            New Object() {"Bottom of boring", txtBottomOfBoring, cbBottomOfBoringUnit},
            New Object() {"Base backfill", cbBaseBackfill},
            New Object() {"Comments", txtComments}}
            ' The 3-pixel offset lowers the label so it lines up with the text of the editors on
            ' its row.
            Controls.Add(New Label() With {.Text = CStr(segment(0)), .Location = New Point(10, y + 3), .AutoSize = True, .BackColor = Color.Transparent})
            ' Every row's controls start at x = 200, which leaves the left column for labels.
            Dim x As Integer = 200
            For i As Integer = 1 To segment.Length - 1
                Dim c As Control = DirectCast(segment(i), Control)
                c.Location = New Point(x, y)
                ' Example: for "Top of protective cover" the TextBox sits at 200 (width 100), the
                ' unit combo at 310 (width 130) and the type combo at 450.
                c.Width = If(c Is txtComments, 420, If(TypeOf c Is TextBox, 100, 130))
                AddHandler c.MouseClick, Sub(s, e) RaiseEvent ControlClick(s, e)
                Controls.Add(c)
                x += c.Width + 10
            Next
            ' Only the row's last control sets the row height, which is its height plus 8 but
            ' never under 30. The Comments row therefore advances 68 pixels.
            y += Math.Max(30, DirectCast(segment(segment.Length - 1), Control).Height + 8)
        Next
    End Sub
End Class
End Namespace
