' Shows a popup list of nets, each with a color swatch, for the user to pick one. PopulateNets
' builds two sorted collections: nets from the part's color data that the manifold actually uses,
' and default nets read from stored schematic XML or, failing that, from layout variables.
' PopulateNetInList then fills the ListView from the used nets, adding the defaults when the check
' box is on. A left click raises NetSelected and closes the form. Size and check state are
' restored from My.Settings on load and saved on close.
Option Explicit On

Public Class frmPopup
    ''' <summary>
    ''' Side, in pixels, of the bottom-right square that is both painted as the size grip and
    ''' treated as the resize hit zone in WndProc.
    ''' </summary>
    Private Const cGrip As Int32 = 12      '  Grip size
    Private Const cCaption As Int32 = 2    '  Caption bar height;

    ''' <summary>
    ''' Raised with the clicked item's text just before the form closes.
    ''' </summary>
    Public Event NetSelected(ByVal NewNetName As String)
    ''' <summary>
    ''' Raised only by the close label, after Close has already run FormClosed; a net selection does
    ''' not raise it.
    ''' </summary>
    Public Event closed()

    ''' <summary>
    ''' Net name to color; the int uses the OLE/RGB layout that ColorTranslator.FromOle reads back.
    ''' This holds nets used in the manifold, while DefaultNetColl holds nets from the schematic or
    ''' layout variables.
    ''' </summary>
    Public ExistingNetColl As SortedList(Of String, Integer)
    Public DefaultNetColl As SortedList(Of String, Integer)
    Public SWApp As SolidWorks.Interop.sldworks.SldWorks
    Public oDoc As SolidWorks.Interop.sldworks.ModelDoc2
    Private oLVar As VESTReadCavityData985.Extensions.classes.LayoutVariables

    ''' <summary>
    ''' Stays False until the first list fill in Load, so setting chkAllNets from settings does not
    ''' refill the list early.
    ''' </summary>
    Private FormLoaded As Boolean = False
    ''' <summary>
    ''' FormHeight is the height after the min/max clamp but before shrinking to fit the screen;
    ''' FormRisize marks that the shrink happened, so FormClosed saves the unshrunk height.
    ''' </summary>
    Private FormHeight As Int32
    Private FormRisize As Boolean
    Private Shared resManager As VestLocalization.ResManager

    ''' <summary>
    ''' Orders ListView items by Text using IsGreaterInPosition in both directions: 1 when x is
    ''' greater, -1 when y is greater, 0 when neither is.
    ''' </summary>
    Public Class AlphaNumericSorterListView
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim li1 As ListViewItem = CType(x, ListViewItem)
            Dim li2 As ListViewItem = CType(y, ListViewItem)
            If IsGreaterInPosition(li1.Text, li2.Text) Then
                Return 1
            ElseIf IsGreaterInPosition(li2.Text, li1.Text) Then
                Return -1
            Else
                Return 0
            End If
        End Function
    End Class

    ''' <summary>
    ''' Localizes control texts and tooltips once the designer has created the controls, then keeps
    ''' the app and document and builds the LayoutVariables that PopulateNets falls back to.
    ''' </summary>
    Public Sub New(ByVal _SWApp As SolidWorks.Interop.sldworks.SldWorks, ByVal _oDoc As SolidWorks.Interop.sldworks.ModelDoc2)
        resManager = New VestLocalization.ResManager()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        resManager = New VestLocalization.ResManager()
        resManager.UpdateFromResourceFile(Me.Controls, Me.Text)
        resManager.UpdateToolTipFromResourseFile(Me.Controls, ToolTip1)
        SWApp = _SWApp
        oDoc = _oDoc
        oLVar = New VESTReadCavityData985.Extensions.classes.LayoutVariables(SWApp, oDoc)

    End Sub
    ''' <summary>
    ''' First releases the collections and document references, then persists width, height and the
    ''' all-nets choice; each block swallows its own errors, so a failure in the first does not stop
    ''' the save.
    ''' </summary>
    Private Sub frmPopup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If ExistingNetColl IsNot Nothing Then
                ExistingNetColl.Clear()
                ExistingNetColl = Nothing
            End If
            If DefaultNetColl IsNot Nothing Then
                DefaultNetColl.Clear()
                DefaultNetColl = Nothing
            End If

            SWApp = Nothing
            oDoc = Nothing
            oLVar = Nothing

        Catch ex As Exception

        End Try

        Try
            My.Settings.NetPopupW = Me.Width
            ' When Load shrank the form to fit the working area, the pre-shrink height is saved
            ' instead, so the user's chosen size survives an open near the screen bottom.
            If FormRisize = True Then
                My.Settings.NetPopupH = FormHeight
            Else
                My.Settings.NetPopupH = Me.Height
            End If
            My.Settings.ShowAllNetsinPopup = chkAllNets.Checked
            My.Settings.Save()
            resManager = Nothing
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Order matters: size from settings, clamp to DPI-scaled limits, record the height, then
    ''' shrink to fit the screen before any list is filled.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MaxsizeConst As Size
        Dim MinsizeConst As Size
        FormLoaded = False
        Me.Width = My.Settings.NetPopupW
        Me.Height = My.Settings.NetPopupH
        MaxsizeConst.Height = ChangeValueAccordingToDPI(303)
        MaxsizeConst.Width = ChangeValueAccordingToDPI(150)
        MaximumSize = MaxsizeConst
        MinsizeConst.Height = ChangeValueAccordingToDPI(126)
        MinsizeConst.Width = ChangeValueAccordingToDPI(90)
        MinimumSize = MinsizeConst
        FormHeight = Me.Height

        ' Example: height 300 with the bottom edge 40 px below the working area gives a height of
        ' 260, and the minimum height also becomes 260 so the form cannot be dragged smaller than
        ' that.
        If DesktopBounds.Bottom > Screen.GetWorkingArea(Me).Bottom Then
            FormRisize = True
            MinsizeConst.Height = Me.Height - (DesktopBounds.Bottom - Screen.GetWorkingArea(Me).Bottom)
            MinsizeConst.Width = Me.Width
            MinimumSize = MinsizeConst
            Me.Height = Me.Height - (DesktopBounds.Bottom - Screen.GetWorkingArea(Me).Bottom)
        End If

        chkAllNets.Checked = My.Settings.ShowAllNetsinPopup
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SizeGripStyle = SizeGripStyle.Show

        Try
            ListView1.ListViewItemSorter = New AlphaNumericSorterListView()
        Catch ex As Exception

        End Try
        ' PopulateNets must run first because PopulateNetInList reads both collections it creates.
        Call PopulateNets() 'Populate global NetColl collection
        Call PopulateNetInList(chkAllNets.Checked)
        FormLoaded = True
        ' FormLoaded is already True here, so checking the box fires CheckedChanged and refills
        ' the list with the default nets when no used nets were found.
        If ListView1.Items.Count < 1 And Not chkAllNets.Checked Then
            chkAllNets.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' Clears the list and images, then rebuilds both collections from scratch on each call.
    ''' </summary>
    Private Sub PopulateNets()
        ' Get current Net colors in part (i.e. already populated in Manifold)
        Dim NetColors As VESTNetColor985.CNetColor
        Dim ExistingNetColls As SortedList(Of String, Integer)
        Dim RedColor As Integer
        Dim GreenColor As Integer
        Dim BlueColor As Integer
        Dim exstNetName As String
        Try
            ListView1.Items.Clear()
            BrowserImageList.Images.Clear()
        Catch ex As Exception

        End Try
        If ExistingNetColl IsNot Nothing Then
            ExistingNetColl.Clear()
            ExistingNetColl = Nothing
        End If
        If DefaultNetColl IsNot Nothing Then
            DefaultNetColl.Clear()
            DefaultNetColl = Nothing
        End If
        ExistingNetColl = New SortedList(Of String, Integer)
        NetColors = New VESTNetColor985.CNetColor
        ExistingNetColls = New SortedList(Of String, Integer)
        ExistingNetColls = NetColors.GetNetColorCollFromPartModelV2(oDoc, SWApp)

        ' Only names that NetNameUsedInManifold accepts are kept; their color comes from the
        ' constituent R, G and B values, packed by RGB as red + green*256 + blue*65536, so
        ' RGB(0,0,255) is 16711680.
        For x As Integer = 0 To ExistingNetColls.Count - 1
            If NetNameUsedInManifold(oDoc, ExistingNetColls.Keys(x)) = True Then
                NetColors.GetNetConstituentColor(ExistingNetColls.Keys(x), RedColor, GreenColor, BlueColor, SWApp, oDoc)
                ExistingNetColl.Add(ExistingNetColls.Keys(x), RGB(RedColor, GreenColor, BlueColor))
            End If
        Next
        ExistingNetColls.Clear()
        ExistingNetColls = Nothing
        NetColors = Nothing

        DefaultNetColl = New SortedList(Of String, Integer)
        ' A non-empty schematic string selects the XML source; otherwise the layout variables
        ' supply the defaults. The tooltip is switched to describe whichever source was used.
        Dim s_DataHI As String = GetStoredManifoldDataHI(oDoc)
        If s_DataHI <> String.Empty Then
            Try
                Call ToolTip1.SetToolTip(chkAllNets, resManager.GetString("ShownetsdefinedintheHydrawSchematic"))
                Dim oManifold As New VelviNex.Manifold
                Dim NColor As New VESTNetColor985.CNetColor
                Dim temp As Integer
                ' If the XML does not parse, DefaultNetColl stays empty.
                If oManifold.ReadFromXMLString(s_DataHI) Then
                    For x = 1 To oManifold.NumberOfNets
                        ' Per-net Try, so a failed color lookup or a duplicate name on Add skips
                        ' only that net.
                        Try
                            NColor.GetNetColor(oManifold.GetNet(x).NetName, temp, SWApp, oDoc)
                            DefaultNetColl.Add(oManifold.GetNet(x).NetName, temp)
                        Catch ex As Exception

                        End Try

                    Next
                End If
                NColor = Nothing
            Catch ex As Exception
            End Try
        Else
            Call ToolTip1.SetToolTip(chkAllNets, resManager.GetString("ShowNetsDefinedInMDToolsOptions"))
            ' Net indices here are 1-based; empty names and names already added are skipped.
            Dim NumberOfNets As Integer = oLVar.GetNumberOfNets
            If NumberOfNets > 0 Then
                For t As Integer = 1 To NumberOfNets
                    exstNetName = oLVar.GetNetName(t)
                    If exstNetName <> String.Empty Then
                        If DefaultNetColl.ContainsKey(exstNetName) = False Then
                            Try
                                ' The color comes back as text; a value that does not parse as an
                                ' integer drops that net.
                                DefaultNetColl.Add(exstNetName, Integer.Parse(oLVar.GetNetColor(t)))
                            Catch ex As Exception
                            End Try

                        End If
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub frmPopup_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.MouseEnter, Me.MouseEnter
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Paints the grip in the bottom-right cGrip square, a dark blue band 32 px high across the
    ''' top, and a black outline.
    ''' </summary>
    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        '  Draw size grip at bottom/right of form sheet
        Dim rc As New Rectangle(ClientSize.Width - cGrip, ClientSize.Height - cGrip, cGrip, cGrip)
        ControlPaint.DrawSizeGrip(e.Graphics, BackColor, rc)
        Me.SizeGripStyle = SizeGripStyle.Show

        ' Draw caption/title bar at top of form sheet
        rc = New Rectangle(0, 0, ClientSize.Width, 32)
        e.Graphics.FillRectangle(Brushes.DarkBlue, rc)
        rc = New Rectangle(-ClientSize.Height = 0, -ClientSize.Width = 0, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawRectangle(Pens.Black, rc)
    End Sub
    ''' <summary>
    ''' &amp;H84 is the Win32 WM_NCHITTEST message; answering 17 (HTBOTTOMRIGHT) lets Windows resize
    ''' the form from the painted grip.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = &H84 Then
            ' LParam packs screen x in the low 16 bits and y in the high bits: &H00C80064 gives
            ' x=100, y=200, which are then converted to client coordinates.
            Dim pos As New Point(m.LParam.ToInt32 And &HFFFF, m.LParam.ToInt32 >> 16)
            pos = Me.PointToClient(pos)
            ' Example: with a 200x300 client area, a point at (190, 295) passes both tests
            ' (190>=188, 295>=288), so it counts as the grip.
            If pos.X >= Me.ClientSize.Width - cGrip And pos.Y >= Me.ClientSize.Height - cGrip Then
                m.Result = CType(17, IntPtr)
                Exit Sub
            End If
        End If
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Needs a selection and the left button; the event is raised while the form is still open,
    ''' then Close triggers FormClosed and the settings save.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        If ListView1.SelectedItems IsNot Nothing AndAlso ListView1.SelectedItems.Count > 0 Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                RaiseEvent NetSelected(ListView1.SelectedItems(0).Text)
                Me.Close()
            End If
        End If
    End Sub

    Private Sub chkAllNets_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllNets.CheckedChanged
        If FormLoaded = True Then
            Call PopulateNetInList(chkAllNets.Checked)
        End If
    End Sub
    ''' <summary>
    ''' Each item's image is a 16x16 bitmap filled with the net color with TransBox1 drawn over it,
    ''' stored in BrowserImageList under "Connection" plus the net name and referenced by that key.
    ''' Any error in the outer Try leaves the list only partly filled.
    ''' </summary>
    Private Sub PopulateNetInList(ByVal PopulateAll As Boolean)
        Try
            Dim Key As String
            Dim fullKey As String

            Try
                ListView1.Items.Clear()
                BrowserImageList.Images.Clear()
            Catch ex As Exception
            End Try

            If ExistingNetColl.Count > 0 Then
                For t As Integer = 0 To ExistingNetColl.Count - 1
                    Key = ExistingNetColl.Keys(t)
                    Dim bmp As New Bitmap(16, 16)
                    Dim g As Graphics = Graphics.FromImage(bmp)
                    Dim newColor As Color = ColorTranslator.FromOle(ExistingNetColl.Values(t))
                    Using br As New SolidBrush(newColor)
                        g.FillRectangle(br, 0, 0, 16, 16)
                    End Using

                    Using ico As System.Drawing.Icon = My.Resources.TransBox1, icoBmp As Bitmap = ico.ToBitmap
                        g.DrawImage(icoBmp, 0, 0)
                    End Using
                    g.Dispose()
                    newColor = Nothing

                    fullKey = "Connection" & Key
                    Try
                        ' Removing an existing key first means the newest bitmap is the one stored
                        ' under that name.
                        If BrowserImageList.Images.ContainsKey(fullKey) Then
                            BrowserImageList.Images.RemoveByKey(fullKey)
                        End If
                    Catch ex As Exception

                    End Try
                    BrowserImageList.Images.Add(fullKey, bmp)
                    ListView1.Items.Add(Key, fullKey)
                    bmp = Nothing


                Next


            End If
            If DefaultNetColl.Count > 0 And PopulateAll = True Then
                For t As Integer = 0 To DefaultNetColl.Count - 1
                    Key = DefaultNetColl.Keys(t)
                    ' Default nets already listed as used are skipped, so each name appears once
                    ' and shows its used-net color.
                    If ExistingNetColl.Count > 0 Then
                        If ExistingNetColl.ContainsKey(Key) Then
                            GoTo nextrow
                        End If
                    End If
                    Dim bmp As New Bitmap(16, 16)
                    Dim g As Graphics = Graphics.FromImage(bmp)
                    Dim newColor As Color = ColorTranslator.FromOle(DefaultNetColl.Values(t))
                    Using br As New SolidBrush(newColor)
                        g.FillRectangle(br, 0, 0, 16, 16)
                    End Using

                    Using ico As System.Drawing.Icon = My.Resources.TransBox1, icoBmp As Bitmap = ico.ToBitmap
                        g.DrawImage(icoBmp, 0, 0)
                    End Using
                    g.Dispose()
                    newColor = Nothing

                    fullKey = "Connection" & Key
                    Try
                        If BrowserImageList.Images.ContainsKey(fullKey) Then
                            BrowserImageList.Images.RemoveByKey(fullKey)
                        End If
                    Catch ex As Exception

                    End Try
                    BrowserImageList.Images.Add(fullKey, bmp)
                    ListView1.Items.Add(Key, fullKey)
                    bmp = Nothing

nextrow:

                Next


            End If
            ' Widens the single column to its longest net name.
            ListView1.Columns.Item(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the ManifoldData string parameter of the VESTSchematicData attribute feature. It
    ''' returns empty when the feature is missing or any call fails, which sends PopulateNets to the
    ''' layout-variable source.
    ''' </summary>
    Private Function GetStoredManifoldDataHI(ByVal oPartDoc As SolidWorks.Interop.sldworks.ModelDoc2) As String
        Try
            If oPartDoc.FeatureByName("VESTSchematicData") Is Nothing Then
                Return String.Empty
            Else
                Return CType(CType(oPartDoc.FeatureByName("VESTSchematicData").GetSpecificFeature2, SolidWorks.Interop.sldworks.Attribute).GetParameter("ManifoldData"), SolidWorks.Interop.sldworks.Parameter).GetStringValue
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Refits the column after the user finishes a resize.
    ''' </summary>
    Private Sub frmPopup_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Try
            ListView1.Columns.Item(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub LblClose_Click(sender As Object, e As EventArgs) Handles LblClose.Click
        Me.Close()
        RaiseEvent closed()

    End Sub
    ''' <summary>
    ''' The field is shared by all instances, and the constructor assigns its own ResManager, so a
    ''' manager set here lasts only when set after construction.
    ''' </summary>
    Public Shared Sub SetResourceManager(ByVal oResourceManager As VestLocalization.ResManager)
        resManager = oResourceManager
    End Sub

    ''' <summary>
    ''' Scales a pixel size for the current DPI with this form as the reference; Load uses it for
    ''' the size limits.
    ''' </summary>
    Private Function ChangeValueAccordingToDPI(ByVal Value As Double) As Double
        Return VESTReadCavityData985.Extensions.classes.CavityData.ChangeDimValueAccordingToDPI(Value, Me)
    End Function

End Class
