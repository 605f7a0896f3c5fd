<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.NavBarGroup1 = New DevExpress.XtraNavBar.NavBarGroup()
        Me.layoutControl = New DevExpress.XtraLayout.LayoutControl()
        Me.PanelControlModule = New DevExpress.XtraEditors.PanelControl()
        Me.NavBarControl = New DevExpress.XtraNavBar.NavBarControl()
        Me.layoutControlGroupForm = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.layoutControlGroupNavBar = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.navBarLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutControlGroupModule = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.splitterItem = New DevExpress.XtraLayout.SplitterItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutControl.SuspendLayout()
        CType(Me.PanelControlModule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NavBarControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControlGroupForm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControlGroupNavBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.navBarLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControlGroupModule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitterItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 4
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Size = New System.Drawing.Size(956, 58)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 550)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(956, 24)
        '
        'NavBarGroup1
        '
        Me.NavBarGroup1.Caption = "NavBarGroup1"
        Me.NavBarGroup1.Expanded = True
        Me.NavBarGroup1.Name = "NavBarGroup1"
        '
        'layoutControl
        '
        Me.layoutControl.AllowCustomization = False
        Me.layoutControl.Controls.Add(Me.PanelControlModule)
        Me.layoutControl.Controls.Add(Me.NavBarControl)
        Me.layoutControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutControl.Location = New System.Drawing.Point(0, 58)
        Me.layoutControl.Margin = New System.Windows.Forms.Padding(0)
        Me.layoutControl.Name = "layoutControl"
        Me.layoutControl.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(2109, 206, 868, 734)
        Me.layoutControl.Root = Me.layoutControlGroupForm
        Me.layoutControl.Size = New System.Drawing.Size(956, 492)
        Me.layoutControl.TabIndex = 8
        Me.layoutControl.Text = "layoutControl1"
        '
        'PanelControlModule
        '
        Me.PanelControlModule.Location = New System.Drawing.Point(215, 24)
        Me.PanelControlModule.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelControlModule.Name = "PanelControlModule"
        Me.PanelControlModule.Size = New System.Drawing.Size(739, 466)
        Me.PanelControlModule.TabIndex = 6
        '
        'NavBarControl
        '
        Me.NavBarControl.AllowHorizontalResizing = DevExpress.Utils.DefaultBoolean.[True]
        Me.NavBarControl.LinkSelectionMode = DevExpress.XtraNavBar.LinkSelectionModeType.AllGroups
        Me.NavBarControl.Location = New System.Drawing.Point(1, 1)
        Me.NavBarControl.Margin = New System.Windows.Forms.Padding(0)
        Me.NavBarControl.Name = "NavBarControl"
        Me.NavBarControl.NavigationPaneGroupClientHeight = 160
        Me.NavBarControl.NavigationPaneMaxVisibleGroups = 10
        Me.NavBarControl.OptionsNavPane.ExpandedWidth = 200
        Me.NavBarControl.PaintStyleKind = DevExpress.XtraNavBar.NavBarViewKind.NavigationPane
        Me.NavBarControl.Size = New System.Drawing.Size(200, 490)
        Me.NavBarControl.StoreDefaultPaintStyleName = True
        Me.NavBarControl.TabIndex = 5
        Me.NavBarControl.Text = "navBarControl1"
        '
        'layoutControlGroupForm
        '
        Me.layoutControlGroupForm.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.layoutControlGroupForm.GroupBordersVisible = False
        Me.layoutControlGroupForm.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.layoutControlGroupNavBar, Me.layoutControlGroupModule, Me.splitterItem})
        Me.layoutControlGroupForm.Name = "layoutControlGroupForm"
        Me.layoutControlGroupForm.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupForm.Size = New System.Drawing.Size(956, 492)
        Me.layoutControlGroupForm.TextVisible = False
        '
        'layoutControlGroupNavBar
        '
        Me.layoutControlGroupNavBar.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.navBarLayoutControlItem})
        Me.layoutControlGroupNavBar.Location = New System.Drawing.Point(0, 0)
        Me.layoutControlGroupNavBar.Name = "layoutControlGroupNavBar"
        Me.layoutControlGroupNavBar.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupNavBar.Size = New System.Drawing.Size(203, 492)
        Me.layoutControlGroupNavBar.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 1, 0, 0)
        Me.layoutControlGroupNavBar.TextVisible = False
        '
        'navBarLayoutControlItem
        '
        Me.navBarLayoutControlItem.BestFitWeight = 20
        Me.navBarLayoutControlItem.Control = Me.NavBarControl
        Me.navBarLayoutControlItem.CustomizationFormText = "navBarLayoutControlItem"
        Me.navBarLayoutControlItem.Location = New System.Drawing.Point(0, 0)
        Me.navBarLayoutControlItem.Name = "layoutControlItem1"
        Me.navBarLayoutControlItem.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.navBarLayoutControlItem.Size = New System.Drawing.Size(200, 490)
        Me.navBarLayoutControlItem.Text = "navBarLayoutControlItem"
        Me.navBarLayoutControlItem.TextVisible = False
        '
        'layoutControlGroupModule
        '
        Me.layoutControlGroupModule.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.PushButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.layoutControlGroupModule.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.layoutControlGroupModule.HeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.layoutControlGroupModule.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.layoutControlGroupModule.Location = New System.Drawing.Point(213, 0)
        Me.layoutControlGroupModule.Name = "layoutControlGroupModule"
        Me.layoutControlGroupModule.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupModule.Size = New System.Drawing.Size(743, 492)
        Me.layoutControlGroupModule.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupModule.Text = "Browser"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.PanelControlModule
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(743, 470)
        Me.LayoutControlItem1.TextVisible = False
        '
        'splitterItem
        '
        Me.splitterItem.Enabled = False
        Me.splitterItem.FixedStyle = DevExpress.XtraLayout.SplitterItemFixedStyles.Left
        Me.splitterItem.Location = New System.Drawing.Point(203, 0)
        Me.splitterItem.Name = "splitterItem"
        Me.splitterItem.Size = New System.Drawing.Size(10, 492)
        '
        'frmRibbon
        '
        Me.AllowFormGlass = DevExpress.Utils.DefaultBoolean.[True]
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(956, 574)
        Me.Controls.Add(Me.layoutControl)
        Me.Controls.Add(Me.RibbonControl)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Name = "frmRibbon"
        Me.Ribbon = Me.RibbonControl
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "frmRibbon"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutControl.ResumeLayout(False)
        CType(Me.PanelControlModule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NavBarControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControlGroupForm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControlGroupNavBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.navBarLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControlGroupModule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitterItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents NavBarGroup1 As DevExpress.XtraNavBar.NavBarGroup
    Private WithEvents layoutControl As DevExpress.XtraLayout.LayoutControl
    Private WithEvents NavBarControl As DevExpress.XtraNavBar.NavBarControl
    Private WithEvents layoutControlGroupForm As DevExpress.XtraLayout.LayoutControlGroup
    Private WithEvents layoutControlGroupNavBar As DevExpress.XtraLayout.LayoutControlGroup
    Private WithEvents navBarLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Private WithEvents layoutControlGroupModule As DevExpress.XtraLayout.LayoutControlGroup
    Private WithEvents splitterItem As DevExpress.XtraLayout.SplitterItem
    Friend WithEvents PanelControlModule As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
End Class
