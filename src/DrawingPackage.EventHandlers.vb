' Routes user actions on the drawing control and its popup menu to the drawing: help, copy, print,
' saving as an image or drawing file, and two groups of checkable options. Each option click flips
' its own menu check, keeps exclusive or mirrored items in step, then calls a routine that sets
' one drawing flag and redraws. Dimension edits made on the drawing go back to mInv and mark the
' application unsaved. ReadProperties decides from the drawing name which options submenu is
' visible, so the name must be set before the menus are right.
Imports System.Windows

Partial Public Class DrawingPackage
    Inherits System.Windows.Controls.UserControl

#Region "Management "

    ''' <summary>
    ''' The control's Tag becomes the help topic only when IsNumeric accepts it. Otherwise an empty
    ''' string is sent to the help service.
    ''' </summary>
    Public Sub mnuHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp.Click
        Dim sHelpString As String = ""

        If IsNumeric(Tag) Then sHelpString = Tag

        mApp.ATVService.DisplayHtmlHelpLink(sHelpString)

    End Sub

    ''' <summary>
    ''' Passes the edited dimension's identifier and new value to mInv together with the application
    ''' object, so the change is applied to the application's data and not only to the drawing.
    ''' </summary>
    Private Sub STDrawings1_DimensionChanged(ByVal eventSender As System.Object, ByVal eventArgs As ATVSTDrawings.DimensionChangedEventArgs) Handles STDrawings1.DimensionChanged
        mInv.ChangeDimension(mApp, eventArgs.Ident, eventArgs.Value)
        mApp.IsDirty = True     'This forces the system to an unsaved state.
    End Sub

    ''' <summary>
    ''' The drawing control asks whether spreadsheet output is allowed. The answer is returned by
    ''' writing the application's EnableExcel setting into the event args.
    ''' </summary>
    Private Sub STDrawings1_ExcelEnabled(ByVal eventSender As System.Object, ByVal eventArgs As ATVSTDrawings.ExcelEnabledEventArgs) Handles STDrawings1.ExcelEnabled
        eventArgs.Enabled = mApp.EnableExcel

    End Sub

    ''' <summary>
    ''' Both branches do the same thing. Any mouse click, whatever the drawing name, attaches
    ''' mnuPopup as the context menu and opens it straight away.
    ''' </summary>
    Private Sub STDrawings1_MouseClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As ATVSTDrawings.MouseClickEventArgs) Handles STDrawings1.MouseClick
        Select Case m_DrawingName
            Case "Tasc_Outline"
                Me.ContextMenu = mnuPopup
                Me.ContextMenu.IsOpen = True
            Case Else
                Me.ContextMenu = mnuPopup
                Me.ContextMenu.IsOpen = True
        End Select

    End Sub

    ''' <summary>
    ''' Shares its action with CopyDrawingToClipboard. Both call STDrawings1.Copy directly.
    ''' </summary>
    Public Sub mnuCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCopy.Click
        STDrawings1.Copy()

    End Sub

    Public Sub mnuPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrint.Click
        STDrawings1.PrintPicture(Nothing, Nothing, Nothing, Nothing)

    End Sub

    Public Sub mnuSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSaveAs.Click
        Dim iDrawingType As ATVSTDrawings.STDrawings.eDrawingType

        'Gets the file name from the user
        CommonDialog1Save.DefaultExt = "png"
        ' The order of these filter pairs matters. FilterIndex is 1-based and follows this order,
        ' and the Select below maps position 1 to PNG through position 7 to DXF. Reordering the
        ' pairs here means changing the Select to match.
        CommonDialog1Save.Filter = "PNG Files (*.png)|*.png|Bitmap Files (*.bmp)|*.bmp|JPEG Files (*.jpg)|*.jpg|GIF Files (*.gif)|*.gif|TIFF Files (*.tif)|*.tif|Windows Media Photo Files (*.wdp)|*.wdp|DXF Files (*.dxf)|*.dxf"
        CommonDialog1Save.FileName = ""

        ' ShowDialog returns a nullable Boolean. Cancelling gives False, so nothing is written and
        ' no format is chosen.
        If CommonDialog1Save.ShowDialog() Then
            Select Case CommonDialog1Save.FilterIndex
                Case 1 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdPNG
                Case 2 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdBmp
                Case 3 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdJpg
                Case 4 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdGif
                Case 5 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdTIF
                Case 6 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdWdp
                Case 7 : iDrawingType = ATVSTDrawings.STDrawings.eDrawingType.hdDXF
            End Select

            Try

                ' Any existing file at the chosen path is deleted before SavePictureAs writes. A
                ' failure in the delete or in the save, such as a locked or read-only file, is
                ' caught below and shown as a message instead of escaping the handler.
                If System.IO.File.Exists(CommonDialog1Save.FileName) Then System.IO.File.Delete(CommonDialog1Save.FileName)
                STDrawings1.SavePictureAs(iDrawingType, CommonDialog1Save.FileName)

                'Try catch for issue 2592
            Catch ex As System.Exception
                MessageBox.Show(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The index is the item name from its eighth character on, e.g. "_optSP_10" gives 10. Renaming
    ''' the items to another prefix length makes Short.Parse throw. Items 0 and 1 exclude each
    ''' other. Items 3 and 8 mirror TL items 3 and 4 because both menus drive the same border and
    ''' dimension flags.
    ''' </summary>
    Public Sub optSP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _optSP_0.Click, _optSP_1.Click, _optSP_2.Click, _optSP_3.Click, _optSP_4.Click, _optSP_5.Click, _optSP_6.Click, _optSP_7.Click, _optSP_8.Click, _optSP_9.Click, _optSP_10.Click, _optSP_11.Click
        Select Case Short.Parse(CType(eventSender, System.Windows.Controls.MenuItem).Name.Substring(7))
            Case 0 'Exchanger Only
                ' Checking item 0 clears item 1, but unchecking it leaves item 1 alone.
                ' ExchangerOnly applies the same exclusion to the drawing flags.
                optSP(0).IsChecked = Not optSP(0).IsChecked
                If optSP(0).IsChecked Then optSP(1).IsChecked = False
                ExchangerOnly(optSP(0).IsChecked)

            Case 1 'End Views Only
                optSP(1).IsChecked = Not optSP(1).IsChecked
                If optSP(1).IsChecked Then optSP(0).IsChecked = False
                EndViewsOnly(optSP(1).IsChecked)


            Case 2
                optSP(2).IsChecked = Not optSP(2).IsChecked
                DrawInternals(optSP(2).IsChecked)

            Case 3
                optSP(3).IsChecked = Not optSP(3).IsChecked
                ' Mirrored so the tube-layout menu shows the same border state, since both menus
                ' set the single DrawBorder flag.
                optTL(3).IsChecked = optSP(3).IsChecked
                DrawBorder(optSP(3).IsChecked)

            Case 4
                optSP(4).IsChecked = Not optSP(4).IsChecked
                InletChannelonLeft(optSP(4).IsChecked)

            Case 5
                optSP(5).IsChecked = Not optSP(5).IsChecked
                NozzleShellIntersection(optSP(5).IsChecked)

            Case 6
                optSP(6).IsChecked = Not optSP(6).IsChecked
                TubesheetFace(optSP(6).IsChecked)


            Case 7
                optSP(7).IsChecked = Not optSP(7).IsChecked
                CompleteExchanger(optSP(7).IsChecked)

            Case 8
                optSP(8).IsChecked = Not optSP(8).IsChecked
                ' Mirrored for the same reason as item 3, because DrawDimensions is one flag
                ' shared by both menus.
                optTL(4).IsChecked = optSP(8).IsChecked
                DrawDimensions(optSP(8).IsChecked)

            Case 9
                optSP(9).IsChecked = Not optSP(9).IsChecked
                NozzleDesignations(optSP(9).IsChecked)

            Case 10
                optSP(10).IsChecked = Not optSP(10).IsChecked
                VerticalExchanger(optSP(10).IsChecked)

        End Select

    End Sub

    Public Sub optTL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _optTL_0.Click, _optTL_1.Click, _optTL_2.Click, _optTL_3.Click, _optTL_4.Click, _optTL_5.Click
        ' Only the last character of the name is parsed. This works for _optTL_0 to _optTL_5, but
        ' an item numbered 10 or higher would be read as its final digit.
        Select Case Short.Parse(CType(eventSender, System.Windows.Controls.MenuItem).Name.Last())
            Case 0
                optTL(0).IsChecked = Not optTL(0).IsChecked
                ' Items 0 to 2 behave like radio choices. Checking one clears the other two menu
                ' checks, and the called routine clears the other two drawing flags. Unchecking
                ' the current one leaves no tube style checked.
                If optTL(0).IsChecked Then
                    optTL(1).IsChecked = False : optTL(2).IsChecked = False
                End If

                DrawTubesAsCircles(optTL(0).IsChecked)

            Case 1
                optTL(1).IsChecked = Not optTL(1).IsChecked
                If optTL(1).IsChecked Then
                    optTL(0).IsChecked = False : optTL(2).IsChecked = False
                End If

                DrawTubesAsCrosses(optTL(1).IsChecked)

            Case 2
                optTL(2).IsChecked = Not optTL(2).IsChecked
                If optTL(2).IsChecked Then
                    optTL(0).IsChecked = False : optTL(1).IsChecked = False
                End If
                DrawTubesAsCirclesAndCrosses(optTL(2).IsChecked)

            Case 3
                optTL(3).IsChecked = Not optTL(3).IsChecked
                ' Kept in step with optSP(3) so the setting-plan menu shows the same border state.
                optSP(3).IsChecked = optTL(3).IsChecked
                DrawBorder(optTL(3).IsChecked)

            Case 4
                optTL(4).IsChecked = Not optTL(4).IsChecked
                optSP(8).IsChecked = optTL(4).IsChecked
                DrawDimensions(optTL(4).IsChecked)

            Case 5
                optTL(5).IsChecked = Not optTL(5).IsChecked
                DisplayTubeLayoutTitles(optTL(5).IsChecked)

        End Select

    End Sub

    ''' <summary>
    ''' Resets the drawing name to the empty default. The parameterless constructor calls this last,
    ''' so any name must be assigned after construction.
    ''' </summary>
    Private Sub UserControl_InitProperties()
        m_DrawingName = m_def_DrawingName

    End Sub

    ''' <summary>
    ''' PropBag is not read; only m_DrawingName matters. Setting-plan names show options menu 0, and
    ''' tube-layout names show menu 1. This routine only makes menus visible. It never collapses a
    ''' menu that an earlier name made visible.
    ''' </summary>
    Private Sub UserControl_ReadProperties(ByRef PropBag As Object)

        Select Case m_DrawingName
            Case "TEAMS_Setting Plan"
                _mnuOptions_0.Visibility = Windows.Visibility.Visible

            Case "HETRAN_Setting Plan", "Tasc_SettingPlan"
                _mnuOptions_0.Visibility = Windows.Visibility.Visible

                ' For these two setting-plan names, the dimensions item is collapsed.
                optSP(8).Visibility = System.Windows.Visibility.Collapsed

            Case "HETRAN_Tube Layout", "TEAMS_Tube Layout", "ENSEA_Tube Layout", "Tasc_TubesheetLayout"
                _mnuOptions_1.Visibility = Windows.Visibility.Visible

        End Select


    End Sub

#End Region

End Class
