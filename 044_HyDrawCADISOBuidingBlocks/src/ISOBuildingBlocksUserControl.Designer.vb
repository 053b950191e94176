<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ISOBuildingBlocksUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ISOBuildingBlocksUserControl))
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.ListViewISOBuildingBlocks = New System.Windows.Forms.ListView
        Me.PanelLabelISOUC = New System.Windows.Forms.Panel
        Me.LblISOBuildingBlock = New System.Windows.Forms.Label
        Me.PanelFillISOUC = New System.Windows.Forms.Panel
        Me.PanelLabelISOUC.SuspendLayout()
        Me.PanelFillISOUC.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList3
        '
        Me.ImageList3.ImageStream = CType(resources.GetObject("ImageList3.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList3.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList3.Images.SetKeyName(0, "ExpandN.ico")
        Me.ImageList3.Images.SetKeyName(1, "ColapseN.ico")
        '
        'ListViewISOBuildingBlocks
        '
        Me.ListViewISOBuildingBlocks.AccessibleDescription = ""
        Me.ListViewISOBuildingBlocks.AccessibleName = "ListViewISOBuildingBlocks"
        Me.ListViewISOBuildingBlocks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewISOBuildingBlocks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewISOBuildingBlocks.Location = New System.Drawing.Point(0, 0)
        Me.ListViewISOBuildingBlocks.Name = "ListViewISOBuildingBlocks"
        Me.ListViewISOBuildingBlocks.Scrollable = False
        Me.ListViewISOBuildingBlocks.ShowItemToolTips = True
        Me.ListViewISOBuildingBlocks.Size = New System.Drawing.Size(153, 126)
        Me.ListViewISOBuildingBlocks.TabIndex = 1
        Me.ListViewISOBuildingBlocks.TileSize = New System.Drawing.Size(80, 50)
        Me.ListViewISOBuildingBlocks.UseCompatibleStateImageBehavior = False
        Me.ListViewISOBuildingBlocks.View = System.Windows.Forms.View.Tile
        '
        'PanelLabelISOUC
        '
        Me.PanelLabelISOUC.AccessibleDescription = ""
        Me.PanelLabelISOUC.AccessibleName = "PanelLabelISOUC"
        Me.PanelLabelISOUC.Controls.Add(Me.LblISOBuildingBlock)
        Me.PanelLabelISOUC.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelLabelISOUC.Location = New System.Drawing.Point(0, 0)
        Me.PanelLabelISOUC.Name = "PanelLabelISOUC"
        Me.PanelLabelISOUC.Size = New System.Drawing.Size(153, 25)
        Me.PanelLabelISOUC.TabIndex = 2
        '
        'LblISOBuildingBlock
        '
        Me.LblISOBuildingBlock.AccessibleDescription = ""
        Me.LblISOBuildingBlock.AccessibleName = "LblISOBuildingBlock"
        Me.LblISOBuildingBlock.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.LblISOBuildingBlock.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblISOBuildingBlock.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblISOBuildingBlock.ImageIndex = 1
        Me.LblISOBuildingBlock.ImageList = Me.ImageList3
        Me.LblISOBuildingBlock.Location = New System.Drawing.Point(0, 0)
        Me.LblISOBuildingBlock.Name = "LblISOBuildingBlock"
        Me.LblISOBuildingBlock.Size = New System.Drawing.Size(153, 25)
        Me.LblISOBuildingBlock.TabIndex = 0
        Me.LblISOBuildingBlock.Text = "Label1"
        Me.LblISOBuildingBlock.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblISOBuildingBlock.UseCompatibleTextRendering = True
        '
        'PanelFillISOUC
        '
        Me.PanelFillISOUC.AccessibleDescription = ""
        Me.PanelFillISOUC.AccessibleName = "PanelFillISOUC"
        Me.PanelFillISOUC.AutoScroll = True
        Me.PanelFillISOUC.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelFillISOUC.Controls.Add(Me.ListViewISOBuildingBlocks)
        Me.PanelFillISOUC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFillISOUC.Location = New System.Drawing.Point(0, 25)
        Me.PanelFillISOUC.Name = "PanelFillISOUC"
        Me.PanelFillISOUC.Size = New System.Drawing.Size(153, 126)
        Me.PanelFillISOUC.TabIndex = 3
        '
        'ISOBuildingBlocksUserControl
        '
        Me.AccessibleDescription = ""
        Me.AccessibleName = "ISOBuildingBlocksUserControl"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.Controls.Add(Me.PanelFillISOUC)
        Me.Controls.Add(Me.PanelLabelISOUC)
        Me.Name = "ISOBuildingBlocksUserControl"
        Me.Size = New System.Drawing.Size(153, 151)
        Me.PanelLabelISOUC.ResumeLayout(False)
        Me.PanelFillISOUC.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents ListViewISOBuildingBlocks As System.Windows.Forms.ListView
    Friend WithEvents PanelLabelISOUC As System.Windows.Forms.Panel
    Friend WithEvents LblISOBuildingBlock As System.Windows.Forms.Label
    Friend WithEvents PanelFillISOUC As System.Windows.Forms.Panel

End Class
