Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.Win32

Partial Public Class DrawingPackage
    Inherits System.Windows.Controls.UserControl

#Region "Management "

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponents()

        'ODS223: OCXを廃止し代替コントロールを実装
        CommonDialog1Save = New SaveFileDialog
        mnuPopup = New System.Windows.Controls.ContextMenu

#Region "default menu items"
        mnuSaveAs = New System.Windows.Controls.MenuItem With {.Name = "mnuSaveAs", .Header = "_Save As...",
                                                               .IsChecked = False, .IsEnabled = True,
                                                               .Visibility = System.Windows.Visibility.Visible}

        mnuPrint = New System.Windows.Controls.MenuItem With {.Name = "mnuPrint", .Header = "_Print",
                                                              .IsChecked = False, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}

        mnuCopy = New System.Windows.Controls.MenuItem With {.Name = "mnuCopy", .Header = "_Copy",
                                                             .IsChecked = False, .IsEnabled = True,
                                                             .Visibility = System.Windows.Visibility.Visible}
#End Region
#Region "BEGIN SP OPTIONS"
        _mnuOptions_0 = New System.Windows.Controls.MenuItem With {.Name = "_mnuOptions_0", .Header = "_Options",
                                                            .Visibility = System.Windows.Visibility.Collapsed,
                                                            .IsChecked = False, .IsEnabled = True}

        _optSP_0 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_0", .Header = "Exchanger Only",
                                                              .IsChecked = False, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_1 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_1", .Header = "End Views Only",
                                                              .IsChecked = False, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}

        _optSP_2 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_2", .Header = "Draw Internals",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_3 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_3", .Header = "Draw Border",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_4 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_4", .Header = "Inlet Channel on Left",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_5 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_5", .Header = "Nozzle/Shell Intersection",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_6 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_6", .Header = "Dimension to Tubesheet Face",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_7 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_7", .Header = "Draw Complete Exchanger",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_8 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_8", .Header = "Draw Dimensions",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optSP_9 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_9", .Header = "Nozzle Designations",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}

        _optSP_10 = New System.Windows.Controls.MenuItem With {.Name = "_optSP_10", .Header = "Show vertical exchangers as _vertical",
                                                               .IsChecked = True, .IsEnabled = True,
                                                               .Visibility = System.Windows.Visibility.Visible}
#End Region

#Region "BEGIN TL OPTIONS"
        _mnuOptions_1 = New System.Windows.Controls.MenuItem With {.Name = "_mnuOptions_1", .Header = "_Options",
                                                            .Visibility = System.Windows.Visibility.Collapsed,
                                                            .IsChecked = False, .IsEnabled = True}

        _optTL_0 = New System.Windows.Controls.MenuItem With {.Name = "_optTL_0", .Header = "Draw Tubes as Circles",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optTL_1 = New System.Windows.Controls.MenuItem With {.Name = "_optTL_1", .Header = "Draw Tubes as Crosses",
                                                              .IsChecked = False, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optTL_2 = New System.Windows.Controls.MenuItem With {.Name = "_optTL_2", .Header = "Draw End Tubes as Circles",
                                                              .IsChecked = False, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optTL_3 = New System.Windows.Controls.MenuItem With {.Name = "_optTL_3", .Header = "Draw Border",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optTL_4 = New System.Windows.Controls.MenuItem With {.Name = "_optTL_4", .Header = "Draw Dimensions",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
        _optTL_5 = New System.Windows.Controls.MenuItem With {.Name = "_optTL_5", .Header = "Display Titles",
                                                              .IsChecked = True, .IsEnabled = True,
                                                              .Visibility = System.Windows.Visibility.Visible}
#End Region

        mnuHelp = New System.Windows.Controls.MenuItem With {.Name = "mnuHelp", .Header = "_Help",
                                                             .IsChecked = False, .IsEnabled = True,
                                                             .Visibility = System.Windows.Visibility.Visible}

        With _mnuOptions_0.Items
            .Add(_optSP_0)
            .Add(_optSP_1)
            .Add(_optSP_2)
            .Add(_optSP_3)
            .Add(_optSP_4)
            .Add(_optSP_5)
            .Add(_optSP_6)
            .Add(_optSP_7)
            .Add(_optSP_8)
            .Add(_optSP_9)
            .Add(_optSP_10)
        End With

        With _mnuOptions_1.Items
            .Add(_optTL_0)
            .Add(_optTL_1)
            .Add(_optTL_2)
            .Add(_optTL_3)
            .Add(_optTL_4)
            .Add(_optTL_5)
        End With

        With mnuPopup.Items
            .Add(mnuSaveAs)
            .Add(mnuPrint)
            .Add(mnuCopy)
            .Add(_mnuOptions_0)
            .Add(_mnuOptions_1)
            .Add(mnuHelp)
        End With

    End Sub

#End Region

End Class
