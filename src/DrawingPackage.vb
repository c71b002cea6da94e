' Hosts a drawing control (STDrawings1) that draws an exchanger from the data of an application
' object given through SetApp. SetApp, SetData and SetUnit all end in Refresh. For setting-plan
' names, Refresh builds a fresh dataset, binds it to mInv and the drawing, picks units, and calls
' RunSettingPlan to configure and display. Menu option routines each set one drawing flag and call
' Display. The zoom members forward to STDrawings1 through the shell zoom interface and re-raise
' its zoom event. MakeTemporaryFile separately writes model values to a fixed-layout text geometry
' file. mApp must be set before Refresh or MakeTemporaryFile run.
Option Strict Off
Option Explicit On

Imports System
Imports System.Windows
Imports ATVSTDrawings
Imports Microsoft.Win32

Partial Public Class DrawingPackage
    Inherits System.Windows.Controls.UserControl
    Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable

    ''' <summary>
    ''' Supplies the file name and the format index to mnuSaveAs_Click.
    ''' </summary>
    Public CommonDialog1Save As SaveFileDialog

    '_____________________________________________________________________________________________________________________________
    '
    ' Handles drawing context menu 
    '_____________________________________________________________________________________________________________________________

    Friend WithEvents mnuSaveAs As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPrint As System.Windows.Controls.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Controls.MenuItem

    'BEGIN "SP" OPTIONS-----------------------------------------------
    Friend WithEvents _optSP_0 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_1 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_2 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_3 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_4 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_5 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_6 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_7 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_8 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_9 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_10 As System.Windows.Controls.MenuItem
    Friend WithEvents _optSP_11 As System.Windows.Controls.MenuItem
    Friend WithEvents _mnuOptions_0 As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Lets the handlers address the separate SP menu-item fields like an array. Any index outside
    ''' 0 to 11 gives Nothing, so reading IsChecked on the result would fail.
    ''' </summary>
    Private ReadOnly Property optSP(ByVal Index As Integer) As System.Windows.Controls.MenuItem
        Get
            Select Case Index
                Case 0
                    Return _optSP_0
                Case 1
                    Return _optSP_1
                Case 2
                    Return _optSP_2
                Case 3
                    Return _optSP_3
                Case 4
                    Return _optSP_4
                Case 5
                    Return _optSP_5
                Case 6
                    Return _optSP_6
                Case 7
                    Return _optSP_7
                Case 8
                    Return _optSP_8
                Case 9
                    Return _optSP_9
                Case 10
                    Return _optSP_10
                Case 11
                    Return _optSP_11
            End Select
            Return Nothing
        End Get
    End Property

    'BEGIN "TL" OPTIONS---------------------------------------------
    Friend WithEvents _optTL_0 As System.Windows.Controls.MenuItem
    Friend WithEvents _optTL_1 As System.Windows.Controls.MenuItem
    Friend WithEvents _optTL_2 As System.Windows.Controls.MenuItem
    Friend WithEvents _optTL_3 As System.Windows.Controls.MenuItem
    Friend WithEvents _optTL_4 As System.Windows.Controls.MenuItem
    Friend WithEvents _optTL_5 As System.Windows.Controls.MenuItem
    Friend WithEvents _mnuOptions_1 As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Same array-style access for the TL items. Any index outside 0 to 5 gives Nothing.
    ''' </summary>
    Private ReadOnly Property optTL(ByVal Index As Integer) As System.Windows.Controls.MenuItem
        Get
            Select Case Index
                Case 0
                    Return _optTL_0
                Case 1
                    Return _optTL_1
                Case 2
                    Return _optTL_2
                Case 3
                    Return _optTL_3
                Case 4
                    Return _optTL_4
                Case 5
                    Return _optTL_5
            End Select
            Return Nothing
        End Get
    End Property

    Friend WithEvents mnuHelp As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPopup As System.Windows.Controls.ContextMenu
    Private objTLData As ATVSTDrawings.SPDataset = New SPDataset
    Private objSPData As ATVSTDrawings.SPDataset = New SPDataset
    ''' <summary>
    ''' Holds the unit set used by the last completed setting-plan display. Refresh compares it with
    ''' mApp.UomSet to decide whether the drawing needs UOMChanged. It starts at 0, so the first
    ''' display with a nonzero set calls UOMChanged.
    ''' </summary>
    Private SaveUOM As Short

    ''' <summary>
    ''' The order is required. The components are created first, then UserControl_InitProperties
    ''' resets the name to empty. Because of this, the named constructor assigns its name only after
    ''' this one returns.
    ''' </summary>
    Public Sub New()
        ' Initial call is required by the Windows designer
        InitializeComponent()
        InitializeComponents()
        UserControl_InitProperties()
    End Sub


    ''' <summary>
    ''' Turning circles on clears the crosses and circles-and-crosses flags. Turning it off leaves
    ''' the other two as they are. Display then redraws with the new flags.
    ''' </summary>
    Private Function DrawTubesAsCircles(ByVal iChecked As Boolean) As Integer
        STDrawings1.DrawTubesAsCircles = iChecked
        If iChecked Then
            STDrawings1.DrawTubesAsCrosses = False
            STDrawings1.DrawTubesAsCirclesAndCrosses = False
        End If
        STDrawings1.Display()
    End Function

    ''' <summary>
    ''' Turning this style on clears the other two tube styles, matching the menu exclusion in
    ''' optTL_Click.
    ''' </summary>
    Private Function DrawTubesAsCrosses(ByVal iChecked As Boolean) As Integer
        STDrawings1.DrawTubesAsCrosses = iChecked
        If iChecked Then
            STDrawings1.DrawTubesAsCircles = False
            STDrawings1.DrawTubesAsCirclesAndCrosses = False
        End If
        STDrawings1.Display()
    End Function

    ''' <summary>
    ''' Turning this style on clears plain circles and plain crosses. Turning it off changes only
    ''' its own flag.
    ''' </summary>
    Private Function DrawTubesAsCirclesAndCrosses(ByVal iChecked As Boolean) As Integer
        STDrawings1.DrawTubesAsCirclesAndCrosses = iChecked
        If iChecked Then
            STDrawings1.DrawTubesAsCrosses = False
            STDrawings1.DrawTubesAsCircles = False
        End If
        STDrawings1.Display()
    End Function

    ''' <summary>
    ''' The Boolean IsChecked arrives as a Short. True becomes -1 and False becomes 0, and CBool
    ''' turns -1 back into True.
    ''' </summary>
    Private Function DrawBorder(ByVal iChecked As Short)
        STDrawings1.DrawBorder = CBool(iChecked)
        STDrawings1.Display()
    End Function

    ''' <summary>
    ''' Like the single-flag routines below, it assigns the Short (-1 or 0, from IsChecked) straight
    ''' to one drawing property and redraws. The property conversion relies on Option Strict Off.
    ''' </summary>
    Private Function DrawDimensions(ByVal iChecked As Short)
        STDrawings1.DrawDimensions = iChecked
        STDrawings1.Display()
    End Function

    Private Function DisplayTubeLayoutTitles(ByVal iChecked As Short)
        STDrawings1.DisplayTubeLayoutTitles = iChecked
        STDrawings1.Display()
    End Function

    Private Function NozzleDesignations(ByVal iChecked As Short)
        STDrawings1.NozzleDesignations = iChecked
        STDrawings1.Display()
    End Function

    Private Function CompleteExchanger(ByVal iChecked As Short)
        STDrawings1.DrawCompleteExchanger = iChecked
        STDrawings1.Display()
    End Function

    Private Function CompareEndlengths()
        STDrawings1.CompareEndlengths()
    End Function

    Private Function TubesheetFace(ByVal iChecked As Short)
        STDrawings1.DimensiontoTubesheetFace = iChecked
        STDrawings1.Display()
    End Function

    Private Function NozzleShellIntersection(ByVal iChecked As Short)
        STDrawings1.DrawNozzleShellIntersection = iChecked
        STDrawings1.Display()
    End Function

    Private Function InletChannelonLeft(ByVal iChecked As Short)
        STDrawings1.DrawInletOnLeft = iChecked
        STDrawings1.Display()
    End Function

    Private Function DrawInternals(ByVal iChecked As Short)
        STDrawings1.DrawInternals = iChecked
        STDrawings1.Display()
    End Function

    ''' <summary>
    ''' End-views-only and exchanger-only exclude each other. Turning one on clears the other, and
    ''' turning it off leaves the other untouched.
    ''' </summary>
    Private Function EndViewsOnly(ByVal iChecked As Short)
        STDrawings1.DrawEndViewsOnly = iChecked
        If iChecked Then STDrawings1.DrawExchangerOnly = False
        STDrawings1.Display()
    End Function

    Private Function ExchangerOnly(ByVal iChecked As Short)
        STDrawings1.DrawExchangerOnly = iChecked
        If iChecked Then STDrawings1.DrawEndViewsOnly = False
        STDrawings1.Display()
    End Function

    ''' <summary>
    ''' Raised by the DrawingName setter after the menus have been updated for the new name.
    ''' </summary>
    Public Event DrawingNameChange()
    Private mApp As ATVInterfacesVB.IATVApp
    Private Const m_def_DrawingName = ""
    ''' <summary>
    ''' Compared as an exact string in ReadProperties, Refresh, RunSettingPlan and the mouse-click
    ''' handler, so case and spaces must match the names listed there.
    ''' </summary>
    Dim m_DrawingName As String
    ''' <summary>
    ''' Receives the dataset, the application object and the exchanger object in Refresh. Dimension
    ''' changes and the nozzle-designation check go through it.
    ''' </summary>
    Dim mInv As Application = New Application()
    ''' <summary>
    ''' Replaced with a new dataset on every setting-plan Refresh, so settings stored on it last
    ''' only until the next refresh.
    ''' </summary>
    Dim m_Dataset As ATVSTDrawings.SPDataset
    Dim mHex As ATVBEXStructure.engExchanger


    Private Const sTitle As String = "Aspen EDR"

    Public Sub Assign(ByRef vName As String, Optional ByVal element As Integer = 0)
    End Sub

    Public ReadOnly Property ControlParent() As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The setter stores the name, recomputes menu visibility, then raises DrawingNameChange. It
    ''' does not redraw; that waits for the next Refresh.
    ''' </summary>
    Public Property DrawingName() As String
        Get
            Return m_DrawingName
        End Get
        Set(ByVal Value As String)
            m_DrawingName = Value
            UserControl_ReadProperties(New Object())
            RaiseEvent DrawingNameChange()
        End Set
    End Property

    Public Sub SetEnableScrollBar(ByVal Enable As Boolean)
        ' Forwards the scroll-bar setting to the drawing's diagram object.
        STDrawings1.Diagram.EnableScrollBar(Enable)
    End Sub

    ''' <summary>
    ''' Reads WPF's IsEnabled. The setter discards the value, so assigning Enabled does not change
    ''' the control.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return Me.IsEnabled
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public WriteOnly Property Required() As Boolean
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public ReadOnly Property Status() As Short
        Get
            Return 1
        End Get
    End Property

    Public WriteOnly Property Unit() As String
        Set(ByVal Value As String)
        End Set
    End Property

    Public ReadOnly Property ControlLeft() As Integer
        Get
        End Get
    End Property

    Public ReadOnly Property ControlTop() As Integer
        Get
        End Get
    End Property

    Public Sub LoadLanguage()
    End Sub

    ''' <summary>
    ''' A StartUpMode above 2 disables Save As before anything else. A shell type code of 9 then
    ''' stops the refresh with no redraw. Tube-layout names reach an empty branch, so only the
    ''' setting-plan names build and display a drawing.
    ''' </summary>
    Public Sub Refresh()
        If mApp.ATVService.StartUpMode > 2 Then mnuSaveAs.IsEnabled = False
        If mApp.GetScalar("ShlType", 0).Value("") = 9 Then Exit Sub

        Select Case m_DrawingName
            Case "TEAMS_Setting Plan", "HETRAN_Setting Plan", "Tasc_SettingPlan", "Tasc_Outline"
                With STDrawings1
                    ' mInv and m_Dataset are cleared before the new dataset is created. The new
                    ' dataset is then handed to mInv and bound to the drawing both before and
                    ' after Initialize.
                    mInv.Dataset = Nothing
                    m_Dataset = Nothing
                    m_Dataset = New ATVSTDrawings.SPDataset
                    mInv.Dataset = m_Dataset
                    .DataSource = m_Dataset
                    .Initialize()
                    .DataSource = m_Dataset
                    mInv.App = mApp
                    ' The exchanger object is used only when the application has a "BEXStructure"
                    ' entry with a non-null Value. Otherwise the new dataset stays bound, no
                    ' display runs and SaveUOM keeps its old value.
                    If mApp.Objects("BEXStructure") IsNot Nothing Then
                        If mApp.Objects("BEXStructure").Value IsNot Nothing Then
                            mInv.Hex = CType(mApp.Objects("BEXStructure").Value, ATVBEXStructure.engExchanger)
                            ' UomSet is 1-based and the default-unit list is read 0-based, so set
                            ' 1 reads entry 0. A default code of 2 sets ExchangerUnits to "2"; any
                            ' other code sets "1".
                            Select Case CInt(mApp.ATVService.GetUom("LengthShort").DefaultUOM(mApp.UomSet - 1))
                                Case 2
                                    m_Dataset.ExchangerUnits = "2"
                                Case Else
                                    m_Dataset.ExchangerUnits = "1"
                            End Select
                            ' UOMChanged runs only when the unit set differs from the last
                            ' completed display. SaveUOM is updated only after RunSettingPlan
                            ' returns, so a failed display makes the next refresh call UOMChanged
                            ' again.
                            If SaveUOM <> mApp.UomSet Then .UOMChanged()
                            m_Dataset.Component("General Data").GeneralDataProperties.ExchType = m_Dataset.ExchangerType
                            ' "TEAMS_Setting Plan" gets one client-program text. Every other
                            ' setting-plan name, including Tasc_Outline, gets the other.
                            If m_DrawingName = "TEAMS_Setting Plan" Then
                                m_Dataset.Component("General Data").GeneralDataProperties.ClientProgram = "Aspen Shell & Tube Mechanical"
                            Else
                                m_Dataset.Component("General Data").GeneralDataProperties.ClientProgram = "Aspen Shell & Tube Exchanger"
                            End If
                            RunSettingPlan(mApp.ATVService.StartUpMode)
                            SaveUOM = mApp.UomSet
                        End If
                    End If
                End With

            Case "HETRAN_Tube Layout", "TEAMS_Tube Layout", "ENSEA_Tube Layout", "Tasc_TubesheetLayout"

        End Select
    End Sub

    ''' <summary>
    ''' The width is taken as given and the height is reduced by 360. Callers must pass hParent of
    ''' at least 360, because WPF rejects a negative Height.
    ''' </summary>
    Public Sub Resize_Renamed(ByRef wParent As Single, ByRef hParent As Single)
        Me.Width = wParent
        Me.Height = hParent - 360
    End Sub

    ''' <summary>
    ''' The application object is stored before the refresh, because Refresh reads mApp at once.
    ''' </summary>
    Public Sub SetApp(ByVal pApp As ATVInterfacesVB.IATVApp)
        mApp = pApp
        SetData()
    End Sub

    ''' <summary>
    ''' SetData and SetUnit both just refresh. A unit change is detected inside Refresh by comparing
    ''' the unit set with SaveUOM.
    ''' </summary>
    Public Sub SetData()
        Refresh()
    End Sub

    Public Sub SetMonitor(ByRef Monitor As Object, ByRef ParentName As String)
    End Sub

    Public Sub SetUnit()
        Refresh()
    End Sub

    ''' <summary>
    ''' The service's active control is cleared while mApp is still set. Afterwards, Refresh,
    ''' SetData or SetUnit would fail on the null mApp until SetApp is called again.
    ''' </summary>
    Public Sub UnloadControl()
        mApp.ATVService.ActiveControl = Nothing
        mApp = Nothing
    End Sub

    Private Sub DrawingPackage_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.SizeChanged
    End Sub

    Private Sub UserControl_Terminate()
        m_Dataset = Nothing
        mHex = Nothing
    End Sub

    ''' <summary>
    ''' PropBag is late-bound under Option Strict Off. The name is written with an empty default.
    ''' </summary>
    Private Sub UserControl_WriteProperties(ByRef PropBag As Object)
        PropBag.WriteProperty("DrawingName", m_DrawingName, "")
    End Sub


    ''' <summary>
    ''' Writes a text file with a title block and a GEOM block. Each GEOM row has six numbers in
    ''' "0.000000E+00" format, and 0.100000E-19 fills unused slots. OpenMode.Output replaces any
    ''' existing file. Model codes are mapped to the file's codes before writing.
    ''' </summary>
    Private Function MakeTemporaryFile(ByRef sFile As String) As Integer
        Dim iUnit As Short
        Dim iUnitChoice As Short
        ' Unit set 1 gives 2, set 2 gives 1, set 3 gives 3, and anything else gives 1. For
        ' example, UomSet 2 is written as 1.000000E+00.
        Select Case mApp.UomSet
            Case 1
                iUnitChoice = 2
            Case 2
                iUnitChoice = 1
            Case 3
                iUnitChoice = 3
            Case Else
                iUnitChoice = 1
        End Select

        ' FreeFile returns a file number not yet in use by the legacy VB file routines.
        iUnit = FreeFile()
        FileOpen(iUnit, sFile, OpenMode.Output)
        ' The file is closed in Finally, so an error from the host does not leave it open.
        Try

        ' The title block is fixed text, so the same lines appear whatever the model holds.
        PrintLine(iUnit, " %%TITLE")
        PrintLine(iUnit, "   1.0000")
        PrintLine(iUnit, "")
        PrintLine(iUnit, "  QTASC1; Water to Water Heat Exchanger")
        PrintLine(iUnit, " 01-SEP-2003 12:11")
        PrintLine(iUnit, " %%END TITLE")
        PrintLine(iUnit, " %%GEOM")
        Dim i As Short
        Dim Head1 As Short
        Dim Head2 As Short
        Dim Shell As Short
        Dim ShellType As Short
        Dim j As Short
        Dim k As Boolean
        Dim Tb1Tp As Single
        Dim Tb2Tp As Single
        Dim Shl1Tp As Single
        Dim Shl2Tp As Single
        Dim z As Object
        Dim za As Object
        Dim zb As Boolean

        Dim ZZX As Short
        Dim bafcut As Short
        Dim crossflow As Short

        ' Shell is reused as a scratch code. Front-head codes 0 and 5 become 1, and every other
        ' code passes through unchanged.
        Shell = CShort(mApp.GetScalar("HdFrType", 0).Value(""))
        Select Case Shell
            Case 0 : Head1 = 1
            Case 5 : Head1 = 1
            Case Else : Head1 = Shell
        End Select
        ' Rear-head codes: 0 becomes 1, 5 becomes 6, 6 becomes 7 and 7 becomes 5. Other codes are
        ' unchanged, so 5 and 7 swap places through 6.
        Shell = CShort(mApp.GetScalar("HdReType", 0).Value(""))
        Select Case Shell
            Case 0 : Head2 = 1
            Case 5 : Head2 = 6
            Case 6 : Head2 = 7
            Case 7 : Head2 = 5
            Case Else : Head2 = Shell
        End Select
        ' Shell codes 0 and 8 become 1, 2 becomes 4, 3 becomes 5, 4 becomes 8, 5 becomes 2 and 9
        ' becomes 3. Codes 1, 6 and 7 are written as they are.
        Shell = CShort(mApp.GetScalar("ShlType", 0).Value(""))
        Select Case Shell
            Case 0, 8 : ShellType = 1
            Case 2 : ShellType = 4
            Case 3 : ShellType = 5
            Case 4 : ShellType = 8
            Case 5 : ShellType = 2
            Case 9 : ShellType = 3
            Case Else : ShellType = Shell
        End Select

        z = mApp.GetScalar("ExchPosi", 0).Value("") 'ExchangerPosition
        ' A position of 0 is written as 1, and any other value is written as read.
        If z = 0 Then
            i = 1
        Else
            i = CShort(mApp.GetScalar("ExchPosi", 0).Value("")) 'ExchangerPosition
        End If

        ' Flow codes 0 and 1 both give j = 1, and code 2 gives 0. Any other code leaves j at its
        ' default 0, so it is handled like code 2 here and when choosing tbcsto below.
        za = mApp.GetScalar("FlowDir", 0).Value("")
        If za = 0 Then 'FlowDirectionEnum.fdCounterCurrent
            j = 1
        Else
            If za = 1 Then 'FlowDirectionEnum.fdCoCurrent
                j = 1
            Else
                If za = 2 Then 'FlowDirectionEnum.fdCrossFlow
                    j = 0
                End If
            End If
        End If

        ' Code 1 sets k True. Code 2, and any code other than 1, leaves k False.
        za = mApp.GetScalar("LocFluidHS", 0).Value("") 'LocationofFluid
        If za = 1 Then 'ptoTubeSide
            k = True
        Else
            If za = 2 Then 'ptoShellSide
                k = False
            End If
        End If

        ' Design values are preferred. A value below 0.0001 counts as unset and falls back to the
        ' inlet operating value. When k is True, the HS quantities fill the tube columns (Tb1Tp,
        ' Tb2Tp) and the CS quantities fill the shell columns. When k is False the sides swap.
        If k Then
            Tb2Tp = mApp.GetScalar("PresDsgnHS", 0).Value("Pa")
            If Tb2Tp < 0.0001 Then Tb2Tp = mApp.GetScalar("PresOperInHS", 0).Value("Pa")
            Shl2Tp = mApp.GetScalar("PresDsgnCS", 0).Value("Pa")
            If Shl2Tp < 0.0001 Then Shl2Tp = mApp.GetScalar("PresOperInCS", 0).Value("Pa") 'InletOperPress or InletDesPress
            Tb1Tp = mApp.GetScalar("TempDsgnHS", 0).Value("K") 'InOutTemp
            If Tb1Tp < 0.0001 Then Tb1Tp = mApp.GetScalar("TempInHS", 0).Value("K")
            Shl1Tp = mApp.GetScalar("TempDsgnCS", 0).Value("K") 'InOutTemp
            If Shl1Tp < 0.0001 Then Shl1Tp = mApp.GetScalar("TempInCS", 0).Value("K")
        Else
            Shl2Tp = mApp.GetScalar("PresDsgnHS", 0).Value("Pa")
            If Shl2Tp < 0.0001 Then Shl2Tp = mApp.GetScalar("PresOperInHS", 0).Value("Pa")
            Tb2Tp = mApp.GetScalar("PresDsgnCS", 0).Value("Pa")
            If Tb2Tp < 0.0001 Then Tb2Tp = mApp.GetScalar("PresOperInCS", 0).Value("Pa")
            Shl1Tp = mApp.GetScalar("TempDsgnHS", 0).Value("K")
            If Shl1Tp < 0.0001 Then Shl1Tp = mApp.GetScalar("TempInHS", 0).Value("K")
            Tb1Tp = mApp.GetScalar("TempDsgnCS", 0).Value("K")
            If Tb1Tp < 0.0001 Then Tb1Tp = mApp.GetScalar("TempInCS", 0).Value("K")
        End If

        ' First GEOM row: unit choice, front head, shell type, rear head, position, then filler.
        ' For example, Head1 = 6 is written as 6.000000E+00.
        PrintLine(iUnit, " " & iUnitChoice.ToString("0.000000E+00") & " " & Head1.ToString("0.000000E+00") & " " & ShellType.ToString("0.000000E+00") & " " & Head2.ToString("0.000000E+00") & " " & i.ToString("0.000000E+00") & " 0.100000E-19")

        ' Second row: shell and kettle diameters and tube length in metres, tube passes from the
        ' results, the j code, then filler.
        PrintLine(iUnit, " " & CDbl(mApp.GetScalar("ShlID", 0).Value("m")).ToString("0.000000E+00") & " " & CDbl(mApp.GetScalar("KetlID", 0).Value("m")).ToString("0.000000E+00") & " " & CDbl(mApp.GetScalar("TubeLng", 0).Value("m")).ToString("0.000000E+00") & " " & CDbl(mApp.GetResultScalar("TubePassNum", 0).Value("")).ToString("0.000000E+00") & " " & j.ToString("0.000000E+00") & " 0.100000E-19")
        ' Third row holds the tube-side and shell-side pressures in Pa and temperatures in K, in
        ' that column order.
        PrintLine(iUnit, " " & Tb2Tp.ToString("0.000000E+00") & " " & Tb1Tp.ToString("0.000000E+00") & " " & Shl2Tp.ToString("0.000000E+00") & " " & Shl1Tp.ToString("0.000000E+00") & " 0.100000E-19 0.100000E-19")

        PrintLine(iUnit, "  7825.35      12082.8      16965.2     0.100000E-19 0.100000E-19 0.100000E-19")


        ' The arrays run from 0 to 5 but only slots 1 to 5 are used, matching the five nozzle
        ' positions written below.
        Dim frdia(5) As Single
        Dim frang(5) As Single
        Dim tbcsrel(5) As Single

        Dim ncsnm(5) As Short
        Dim tbcsto(5) As Short
        For ZZX = 1 To 5
            frdia(ZZX) = 0
            frang(ZZX) = 0
            tbcsrel(ZZX) = 0
            ncsnm(ZZX) = 0
            tbcsto(ZZX) = 0
        Next ZZX
        ' Only positions 1 to 3 are read from the model; 4 and 5 stay zero. Shell + 1 equals ZZX
        ' in this loop, so each value lands in its own position's slot.
        For ZZX = 1 To 3
            Shell = ZZX - 1
            If Shell >= 0 And Shell < 5 Then
                frdia(Shell + 1) = CSng(mApp.GetArray("NozActualIDTS", False).Values(ZZX, "m"))
                frang(Shell + 1) = CSng(mApp.GetArray("NozOrieAngleTS", False).Values(ZZX))
            End If
            ncsnm(ZZX) = CShort(mApp.GetArray("NozNumSS", False).Values(ZZX))
            tbcsrel(Shell + 1) = CSng(mApp.GetArray("NozOrieAngleSS", False).Values(ZZX))
        Next ZZX

        ' If the model gives no count for position 1, it defaults by shell code: 4 or 9 gives 2,
        ' any other gives 1.
        If ncsnm(1) = 0 Then
            za = mApp.GetScalar("ShlType", 0).Value("")
            If za = 4 OrElse za = 9 Then 'TEMA P & W
                ncsnm(1) = 2
            Else
                ncsnm(1) = 1
            End If
        End If

        ' Same defaulting for position 2: shell code 4 or 5 gives 2, any other gives 1.
        If ncsnm(2) = 0 Then
            za = mApp.GetScalar("ShlType", 0).Value("")
            If (za = 4 OrElse za = 5) Then 'TEMA N & P
                ncsnm(2) = 2
            Else
                ncsnm(2) = 1
            End If
        End If

        ' The orientation codes come from the raw shell code, not the mapped ShellType, combined
        ' with j. For example, code 0 with j = 1 gives 4 and 3. Code 8, and codes 0 to 2 with a j
        ' other than 0 or 1, leave both slots at 0.
        za = mApp.GetScalar("ShlType", 0).Value("")
        zb = CBool(za = 0 OrElse za = 1) 'TEMA A & B
        If zb Then
            Select Case j
                Case 0
                    tbcsto(1) = 3
                    tbcsto(2) = 4
                Case 1
                    tbcsto(1) = 4
                    tbcsto(2) = 3
            End Select
        Else
            zb = CBool(za = 2) 'TEMA C
            If zb Then
                Select Case j
                    Case 0
                        tbcsto(1) = 3
                        tbcsto(2) = 3
                    Case 1
                        tbcsto(1) = 4
                        tbcsto(2) = 4
                End Select
            Else
                zb = CBool(za = 3 OrElse za = 4) 'TEMA D & E
                If zb Then
                    tbcsto(1) = 6
                    tbcsto(2) = 6
                Else
                    zb = CBool(za = 5) 'TEMA F
                    If zb Then
                        tbcsto(1) = 6
                        tbcsto(2) = 5
                    Else
                        zb = CBool(za = 6) 'TEMA G
                        If zb Then
                            tbcsto(1) = 6
                            tbcsto(2) = 6
                            tbcsto(5) = 6
                            tbcsto(5) = 6
                        Else
                            zb = CBool(za = 7) 'TEMA H
                            If zb Then
                                tbcsto(1) = 6
                                tbcsto(2) = 6
                            Else
                                zb = CBool(za = 9) 'SERIES_E
                                If zb Then
                                    tbcsto(1) = 5
                                    tbcsto(2) = 6
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Writes one tube-side nozzle row per position. A diameter above 0.0001 is written with
        ' its angle. Position 1 without a diameter gets a fixed default row, and the others get a
        ' filler row.
        For ZZX = 1 To 5
            If (frdia(ZZX) > 0.0001) Then
                PrintLine(iUnit, " " & frdia(ZZX).ToString("0.000000E+00") & "  1.00000      1.00000     " & frang(ZZX).ToString("0.000000E+00") & " 0.100000E-19 0.100000E-19")
            Else
                If ZZX = 1 Then
                    PrintLine(iUnit, " 0.254000      1.00000      1.00000      180.000     0.100000E-19 0.100000E-19")
                Else
                    PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
                End If
            End If
        Next ZZX

        ' The shell-side nozzle counts for positions 1 to 5, each written with E+00 format.
        PrintLine(iUnit, " " & ncsnm(1).ToString("0.000000E+00") & " " & ncsnm(2).ToString("0.000000E+00") & " " & ncsnm(3).ToString("0.000000E+00") & " " & ncsnm(4).ToString("0.000000E+00") & " " & ncsnm(5).ToString("0.000000E+00") & " 0.100000E-19")

        ' Each position always writes exactly three rows, so the block length does not depend on
        ' the counts. For example, a count of 3 gives two data rows and one filler row. A count of
        ' 0 gives three filler rows, and counts above 5 give three data rows.
        For ZZX = 1 To 5
            If ncsnm(ZZX) = 0 Then
                PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
                PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
                PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
            Else
                Select Case ncsnm(ZZX)
                    Case 1
                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & tbcsto(ZZX).ToString("0.000000E+00") & " " & tbcsrel(ZZX).ToString("0.000000E+00") & " 0.100000E-19 0.100000E-19 0.100000E-19")
                        PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
                        PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")

                    Case 2
                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                         tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                         tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                         CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                         tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                         tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
                        PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")

                    Case 3
                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))


                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & tbcsto(ZZX).ToString("0.000000E+00") & " " & tbcsrel(ZZX).ToString("0.000000E+00") & " 0.100000E-19 0.100000E-19 0.100000E-19")

                        PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")

                    Case 4

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")

                    Case 5

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " 0.100000E-19 0.100000E-19 0.100000E-19")

                    Case Else

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                        PrintLine(iUnit, " " & CDbl(mApp.GetArray("NozActualIDSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00") & " " & _
                                        CDbl(mApp.GetArray("NozDiamSS", False).Values(ZZX, "m")).ToString("0.000000E+00") & " " & _
                                        tbcsto(ZZX).ToString("0.000000E+00") & " " & _
                                        tbcsrel(ZZX).ToString("0.000000E+00"))

                End Select
            End If
        Next ZZX

        ' Baffle types 0 and 1 map to 1, 2 maps to 2 and 6 maps to 4. Every other value maps to 3.
        za = mApp.GetScalar("BafType", 0).Value("") 'TypeofBaffleCut
        If za = 0 OrElse za = 1 Then 'Segmental or Single Segmental
            bafcut = 1
        Else
            If za = 2 Then 'Disk and Doughnut
                bafcut = 2
            Else
                If za = 6 Then 'no tubes in the window
                    bafcut = 4
                Else '(3,4,5) 'nibble_Cut, Helical,Rod
                    bafcut = 3
                End If
            End If
        End If

        ' Orientation codes 0 and 1 give 2, and any other code gives 1.
        za = mApp.GetScalar("BafOrie", 0).Value("") 'BaffleOrientation
        If za = 0 OrElse za = 1 Then 'ptoVertical Or ptoHorizontal
            crossflow = 2
        Else 'ptoRotated
            crossflow = 1
        End If

        ' Both branches write two rows. With no baffles, the first value is 1.00000 and the rest
        ' is filler. Otherwise the first value is 0.00000, followed by cut type, cut percentage,
        ' centre spacing, crossflow code and count, then a row with the inlet and outlet spacings.
        If mApp.GetResultScalar("BafNum", 0).Value("") = 0 Then 'NumberofBaffles
            PrintLine(iUnit, "  1.00000     0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
            PrintLine(iUnit, " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
        Else
            PrintLine(iUnit, "  0.00000     " & bafcut.ToString("0.000000E+00") & " " & CDbl(mApp.GetResultScalar("BafCutPercDiam", 0).Value("")).ToString("0.000000E+00") & " " & CDbl(mApp.GetResultScalar("BafSpcCC", 0).Value("m")).ToString("0.000000E+00") & " " & crossflow.ToString("0.000000E+00") & " " & CDbl(mApp.GetResultScalar("BafNum", 0).Value("")).ToString("0.000000E+00"))
            PrintLine(iUnit, " " & CDbl(mApp.GetResultScalar("BafSpcIn", 0).Value("m")).ToString("0.000000E+00") & " " & CDbl(mApp.GetResultScalar("BafSpcOut", 0).Value("m")).ToString("0.000000E+00") & " 0.100000E-19 0.100000E-19 0.100000E-19 0.100000E-19")
        End If

        PrintLine(iUnit, " %%END GEOM")


        Finally
            FileClose(New Integer() {iUnit})
        End Try

        Return MakeTemporaryFile
    End Function

    ''' <summary>
    ''' Sets the temp directory, the dataset's weld and clearance distances and the display flags
    ''' before Display runs, so the first drawing already uses them. The result is Display's return
    ''' value. A true result from the nozzle-designation check afterwards marks the application
    ''' unsaved.
    ''' </summary>
    Private Function RunSettingPlan(ByVal startupmode As Integer) As Integer
        With STDrawings1
            .Temp_Directory = mApp.ATVService.GetTempPath
            .Mechx = True
            m_Dataset.TubeDistanceBetweenWelds = 0.05
            m_Dataset.ShellDistanceBetweenWelds = 0.05
            m_Dataset.FloatingDishToShellClearance = 0.05
            .ShowOptions = True
            .Visible = True
            .Editable = True
            .DrawFractionsForBritishUnits = False

            ' Every name gets the same display type. Tasc_Outline also forces exchanger-only with
            ' no end views, dimensions or border. These are set on the drawing, and the menu
            ' checks are left unchanged.
            Select Case m_DrawingName
                Case "Tasc_Outline"
                    .DisplayType = ATVSTDrawings.STDrawings.eSPDisplayType.TASC_ONLY
                    .DrawExchangerOnly = True
                    .DrawEndViewsOnly = False
                    .DrawDimensions = False
                    .DrawBorder = False
                Case Else
                    .DisplayType = ATVSTDrawings.STDrawings.eSPDisplayType.TASC_ONLY
            End Select
            RunSettingPlan = .Display(startupmode)
        End With
        If mInv.CheckNozzleDesignations(mApp) Then mApp.IsDirty = True

    End Function

    Function PrintMe(ByRef hdcPrint As Integer, ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

    End Function

    ''' <summary>
    ''' The bottom is nTop plus PreferredAspectRatio × 10757, rounded by CInt (banker's rounding).
    ''' For example, ratio 0.5 gives 5378.5, which rounds to 5378, so nTop 100 gives 5478. When hMf
    ''' is 0 the result is -1.
    ''' </summary>
    Function GetBottom(ByRef nTop As Integer) As Integer

        If STDrawings1.hMf <> 0 Then
            Dim nHeight = CInt(STDrawings1.PreferredAspectRatio * 10757)
            GetBottom = nTop + nHeight
        Else
            GetBottom = -1
        End If

    End Function

    ''Verticle Exhanger
    Private Sub VerticalExchanger(ByVal iChecked As Short)
        ' Sets the vertical-drawing flag from the menu's Short (-1 or 0) and redraws.
        STDrawings1.DrawVertical = iChecked
        STDrawings1.Display()
    End Sub

    ''' <summary>
    ''' Does the same as the Copy menu item.
    ''' </summary>
    Function CopyDrawingToClipboard() As Integer
        STDrawings1.Copy()
    End Function

    ''' <summary>
    ''' Me.New() resets the name to empty, so the name is assigned after it. ReadProperties then
    ''' sets menu visibility. Unlike the DrawingName setter, this does not raise DrawingNameChange.
    ''' </summary>
    Public Sub New(ByVal drawingName As String)
        ' Initial call is required by the Windows designer
        Me.New()
        m_DrawingName = drawingName
        UserControl_ReadProperties(New Object())
    End Sub


#Region "Management"
    ''' <summary>
    ''' Detaches the four drawing-control handlers so STDrawings1 no longer calls into this
    ''' instance. Event handlers on the menu items stay attached.
    ''' </summary>
    Public Sub Dispose()
        RemoveHandler STDrawings1.ExcelEnabled, AddressOf STDrawings1_ExcelEnabled
        RemoveHandler STDrawings1.MouseClick, AddressOf STDrawings1_MouseClickEvent
        RemoveHandler STDrawings1.DimensionChanged, AddressOf STDrawings1_DimensionChanged
        RemoveHandler STDrawings1.ShellZoomChanged, AddressOf DrawingPackage_ShellZoomChanged

    End Sub

#Region "Management "

    Private Sub innerBorder_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles innerBorder.SizeChanged

    End Sub

    Public Sub RemoveBorderThickness()
        STDrawings1.BorderThickness = New Thickness(0)
    End Sub
    Public Sub AddMargin()
        Me.Margin = New Thickness(18, 0, 18, 0)
    End Sub

#End Region

#Region "Manage zooming"

    ' raise event to parent when zoom changed event received from control
    Private Sub DrawingPackage_ShellZoomChanged(ByVal eventSender As System.Object, ByVal eventArgs As BelneLia.EDR.Infrastructure.Events.ShellZoomChangedEventArgs) Handles STDrawings1.ShellZoomChanged
        ' Re-raises with a new args object carrying the same ZoomToSet. The sender stays the
        ' drawing control, not this user control.
        RaiseEvent ShellZoomChanged(eventSender, New BelneLia.EDR.Infrastructure.Events.ShellZoomChangedEventArgs(eventArgs.ZoomToSet))
    End Sub

    ''' <summary>
    ''' STDrawings1 is used through the zoom interface. The result is False only when STDrawings1 is
    ''' Nothing; otherwise the control answers.
    ''' </summary>
    ReadOnly Property SupportsZoom() As Boolean Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable.SupportsZoom
        Get
            Dim shellZoomable As Global.BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable
            shellZoomable = STDrawings1
            If shellZoomable IsNot Nothing Then
                Return shellZoomable.SupportsZoom
            End If
            Return False
        End Get
    End Property

    Public Event ShellZoomChanged(ByVal Sender As Object, ByVal e As BelneLia.EDR.Infrastructure.Events.ShellZoomChangedEventArgs) Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable.ShellZoomChanged

    ''' <summary>
    ''' Forwards both zoom values to the drawing control, and does nothing when STDrawings1 is
    ''' Nothing.
    ''' </summary>
    Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable.Zoom

        Dim shellZoomable As Global.BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable
        shellZoomable = STDrawings1
        If shellZoomable IsNot Nothing Then
            shellZoomable.Zoom(oldValue, newValue)
        End If

    End Sub

    ''' <summary>
    ''' Forwards zoom-to-fit to the drawing control under the same null check.
    ''' </summary>
    Public Sub ZoomToFit() Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable.ZoomToFit
        Dim shellZoomable As Global.BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable
        shellZoomable = STDrawings1
        If shellZoomable IsNot Nothing Then
            shellZoomable.ZoomToFit()
        End If
    End Sub

    ''' <summary>
    ''' Read directly from the drawing control rather than through the interface, with no null
    ''' check.
    ''' </summary>
    ReadOnly Property CurrentZoomFactor() As Double Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable.CurrentZoomFactor
        Get
            Return STDrawings1.GetCurrentZoomFactor
        End Get
    End Property

#End Region
#End Region

End Class
