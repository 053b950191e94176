' Tests the port-name editor, symbol alignment, text height and price purge assemblies. One test
' types all six of their commands into the host and checks that the symbol is untouched. The
' others call the forms' handlers or the commands' worker methods directly, by reflection when
' they are not public, on symbols built by AddSymbol. AddSymbol makes a valve block reference with
' the valve XData and any requested attributes. Height reads an attribute's height back by its
' tag.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports HyDrawSystem
Imports ObvaRia
Imports Xunit

''' <summary>071, 073, 033 and 052 on drawings of the AutoCAD stand-in: the commands typed in the host stop at
''' the licence check; behind it, the code each command runs once the check passes.</summary>
Public Class SymbolEditTests
    Private Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(SymbolEditTests).Assembly.Location)

    ''' <summary>A valve symbol: a block reference at the position, its definition a 10 x 4 rectangle at the
    ''' origin, with the given attributes (tag, height) and the "VESTHyDraw" XData the core reads.</summary>
    Private Shared Function AddSymbol(ByVal oDoc As Document, ByVal Position As Point3d, ParamArray Attributes() As Object) As BlockReference
        ' The XML marks the symbol's component type as Valve. It is stored under group 1004 below,
        ' the binary chunk the symbol XData is read from.
        Dim Xml As String = "<Properties><Property InternalName=""ComponentType"" Value=""Valve"" /></Properties>"
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRegApps As RegAppTable = tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            ' The Has check lets AddSymbol run several times on one drawing. Adding the same
            ' application name twice would fail.
            If Not oRegApps.Has("VESTHyDraw") Then
                Dim oRegApp As New RegAppTableRecord With {.Name = "VESTHyDraw"}
                oRegApps.Add(oRegApp)
                tr.AddNewlyCreatedDBObject(oRegApp, True)
            End If
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite)
            ' A Guid in the name gives each call its own definition, so two symbols in one drawing
            ' never share or clash on a block name.
            Dim oBlock As New BlockTableRecord With {.Name = "Valve" & Guid.NewGuid.ToString("N")}
            bt.Add(oBlock)
            tr.AddNewlyCreatedDBObject(oBlock, True)
            Dim oFrame As New Polyline
            ' The two vertices, (0,0) and (10,4), span a 10 x 4 box at the origin. The alignment
            ' test uses this box as the symbol's extents.
            oFrame.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
            oFrame.AddVertexAt(1, New Point2d(10, 4), 0, 0, 0)
            oBlock.AppendEntity(oFrame)
            tr.AddNewlyCreatedDBObject(oFrame, True)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim oSymbol As New BlockReference(Position, oBlock.ObjectId)
            ms.AppendEntity(oSymbol)
            tr.AddNewlyCreatedDBObject(oSymbol, True)
            oSymbol.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                                             New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes(Xml)))
            ' Attributes come in tag and height pairs, hence Step 2. An odd count throws when
            ' Attributes(i + 1) is read past the end.
            For i As Integer = 0 To Attributes.Length - 1 Step 2
                ' Every attribute gets the text "A" and sits at the symbol's insertion point. Only
                ' its tag and height differ from call to call.
                Dim oAttribute As New AttributeReference With {.Tag = Attributes(i), .TextString = "A", .Height = Attributes(i + 1), .Position = Position}
                oSymbol.AttributeCollection.AppendAttribute(oAttribute)
                tr.AddNewlyCreatedDBObject(oAttribute, True)
            Next
            tr.Commit()
            Return oSymbol
        End Using
    End Function

    Private Shared Function Height(ByVal oSymbol As BlockReference, ByVal Tag As String) As Double
        Using tr As Transaction = oSymbol.Database.TransactionManager.StartTransaction()
            ' Both the Return and the Throw below leave the Using first, so the read-only
            ' transaction is always disposed.
            For Each id As ObjectId In oSymbol.AttributeCollection
                Dim oAttribute As AttributeReference = tr.GetObject(id, OpenMode.ForRead)
                If oAttribute.Tag = Tag Then Return oAttribute.Height
            Next
        End Using
        ' A tag that the symbol does not carry fails the test with the tag in the exception
        ' message.
        Throw New KeyNotFoundException(Tag)
    End Function

    Private Shared Sub Invoke(ByVal Target As Object, ByVal OwnType As Type, ByVal Name As String, ParamArray Args() As Object)
        ' The flags find public or private, instance or static methods. Target is Nothing for
        ' static ones. If no method has that name, GetMethod returns Nothing, and the Invoke on it
        ' throws.
        OwnType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).Invoke(Target, Args)
    End Sub

    <Fact>
    Public Sub Commands_RefusedByTheLicence_LeaveTheDrawingAsItWas()
        Dim Output As New StringWriter
        ' Each of the six commands is typed on its own line, so the host runs them one after
        ' another with no answers queued for any prompt.
        Dim oHost As New AcadHost.Host(New StringReader("HyDrawEditPortName" & vbLf & "HyDrawAlignSymbols" & vbLf & "HyDrawAlignSymbolPorts" & vbLf &
                                                        "HyDrawAlignSystemPortNames" & vbLf & "HyDrawChangeTextHeight" & vbLf & "HyDrawPurgePrice" & vbLf), Output)
        oHost.Start({"HyDrawCADEditSymbolPortName.dll", "HyDrawCADAlignSymbols.dll", "HyDrawCADChangeTextHeight.dll", "HyDrawCADRemovePrice.dll"}.Select(Function(f) Path.Combine(Dir, f)), Nothing)
        ' The symbol is added after Start, once the host has an active drawing, with Item# at
        ' height 2.5 as the baseline for the checks below.
        Dim oSymbol As BlockReference = AddSymbol(Application.DocumentManager.MdiActiveDocument, New Point3d(3, 3, 0), "Item#", 2.5)
        oHost.Run()
        ' Unknown command would mean a command was not registered. Error in command would mean it
        ' threw before or at its check.
        Assert.DoesNotContain("Unknown command", Output.ToString())
        Assert.DoesNotContain("Error in command", Output.ToString())
        Assert.Equal(New Point3d(3, 3, 0), oSymbol.Position)
        Assert.Equal(2.5, Height(oSymbol, "Item#"))
    End Sub

    <Fact>
    Public Sub EditPortName_WritesBothNamesWhenBothAreShown()
        ' Each direct test opens its own drawing, so symbols and PORT blocks from other tests do
        ' not mix in.
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oSymbol As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        Dim oPort As BlockReference
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' A PORT block with its PORT_NAME attribute inside the symbol's definition.
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite)
            Dim oPortBlock As New BlockTableRecord With {.Name = "PORT"}
            bt.Add(oPortBlock)
            tr.AddNewlyCreatedDBObject(oPortBlock, True)
            oPort = New BlockReference(New Point3d(0, 2, 0), oPortBlock.ObjectId)
            ' The port is placed inside the symbol's definition, not in model space, because the
            ' editor lists ports nested in the symbol.
            CType(tr.GetObject(oSymbol.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oPort)
            tr.AddNewlyCreatedDBObject(oPort, True)
            Dim oName As New AttributeReference With {.Tag = "PORT_NAME", .TextString = "P", .Height = 1}
            oPort.AttributeCollection.AppendAttribute(oName)
            tr.AddNewlyCreatedDBObject(oName, True)
            tr.Commit()
        End Using
        HyDrawCAD_EditSymbolPortName.frmEditPortName.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New HyDrawCAD_EditSymbolPortName.frmEditPortName(oSymbol.ObjectId)
            Dim oGrid As DataGridView = oForm.Controls.Find("DataGridViewPorts", True)(0)
            oForm.Show()
            ' Column 1 holds the port's current name. Column 2 is filled with the second name,
            ' which the editor joins to the first.
            Assert.Equal("P", oGrid.Rows(0).Cells(1).Value)
            oGrid.Rows(0).Cells(2).Value = "T"
            CType(oForm.Controls.Find("chkName", True)(0), CheckBox).Checked = True
            CType(oForm.Controls.Find("ChkOtherName", True)(0), CheckBox).Checked = True
            ' The OK handler is called directly with its usual sender and event arguments, as the
            ' button would call it.
            Invoke(oForm, oForm.GetType, "OK_Button_Click", oForm, EventArgs.Empty)
        End Using
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oName As AttributeReference = tr.GetObject(oPort.AttributeCollection(0), OpenMode.ForRead)
            ' With both names ticked, the first name P and the second name T are written as
            ' "P(T)".
            Assert.Equal("P(T)", oName.TextString)
        End Using
    End Sub

    <Fact>
    Public Sub EditPortName_OKAfterADeletedPortAndATypeChoiceKeepsTheEdits()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oSymbol As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        Dim oPorts As New List(Of BlockReference)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite)
            Dim oPortBlock As New BlockTableRecord With {.Name = "PORT"}
            bt.Add(oPortBlock)
            tr.AddNewlyCreatedDBObject(oPortBlock, True)
            For Each sName As String In {"A", "B"}
                ' oPorts.Count gives port A y = 0 and port B y = 1, so the two ports sit at
                ' different points in the definition.
                Dim oPort As New BlockReference(New Point3d(0, oPorts.Count, 0), oPortBlock.ObjectId)
                CType(tr.GetObject(oSymbol.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oPort)
                tr.AddNewlyCreatedDBObject(oPort, True)
                Dim oName As New AttributeReference With {.Tag = "PORT_NAME", .TextString = sName, .Height = 1}
                oPort.AttributeCollection.AppendAttribute(oName)
                tr.AddNewlyCreatedDBObject(oName, True)
                oPorts.Add(oPort)
            Next
            tr.Commit()
        End Using
        HyDrawCAD_EditSymbolPortName.frmEditPortName.SetResourceManager(New VestLocalization.ResManager)
        Using oForm As New HyDrawCAD_EditSymbolPortName.frmEditPortName(oSymbol.ObjectId)
            Dim oGrid As DataGridView = oForm.Controls.Find("DataGridViewPorts", True)(0)
            oForm.Show()
            ' Port B's row deleted (hidden), a type chosen (which saves at once), then A renamed and OK.
            oGrid.Rows(1).Visible = False
            ' SavePortName is the save that choosing a type triggers. It runs between the row
            ' being hidden and the rename, so OK must keep both edits.
            Invoke(oForm, oForm.GetType, "SavePortName")
            oGrid.Rows(0).Cells(1).Value = "A1"
            Invoke(oForm, oForm.GetType, "OK_Button_Click", oForm, EventArgs.Empty)
        End Using
        ' A hidden row counts as a deleted port, so OK erases port B.
        Assert.True(oPorts(1).IsErased)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oName As AttributeReference = tr.GetObject(oPorts(0).AttributeCollection(0), OpenMode.ForRead)
            Assert.Equal("A1", oName.TextString)
        End Using
    End Sub

    <Fact>
    Public Sub EditPortName_AHiddenPortNameStaysHiddenOnCancelAndShowsWhenANameIsChosen()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oSymbol As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        ' The attribute is created outside the transaction, so the test keeps a handle to read
        ' Visible and TextString after each form closes.
        Dim oName As New AttributeReference With {.Tag = "PORT_NAME", .TextString = "P", .Height = 1, .Visible = False}
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRegApps As RegAppTable = tr.GetObject(oDoc.Database.RegAppTableId, OpenMode.ForWrite)
            ' DualPortName is registered because the attribute's XData below names that
            ' application.
            Dim oRegApp As New RegAppTableRecord With {.Name = "DualPortName"}
            oRegApps.Add(oRegApp)
            tr.AddNewlyCreatedDBObject(oRegApp, True)
            Dim bt As BlockTable = tr.GetObject(oDoc.Database.BlockTableId, OpenMode.ForWrite)
            Dim oPortBlock As New BlockTableRecord With {.Name = "PORT"}
            bt.Add(oPortBlock)
            tr.AddNewlyCreatedDBObject(oPortBlock, True)
            Dim oPort As New BlockReference(New Point3d(0, 2, 0), oPortBlock.ObjectId)
            CType(tr.GetObject(oSymbol.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oPort)
            tr.AddNewlyCreatedDBObject(oPort, True)
            oPort.AttributeCollection.AppendAttribute(oName)
            tr.AddNewlyCreatedDBObject(oName, True)
            ' Saved with neither name shown (mode 3).
            oName.XData = New ResultBuffer(New TypedValue(1001, "DualPortName"), New TypedValue(1000, "P"), New TypedValue(1000, ""), New TypedValue(1040, 3.0))
            tr.Commit()
        End Using
        HyDrawCAD_EditSymbolPortName.frmEditPortName.SetResourceManager(New VestLocalization.ResManager)
        ' Cancel runs first and OK second. Each pass builds a new form, so the second pass starts
        ' from whatever Cancel left in the drawing.
        For Each bOK As Boolean In {False, True}
            Using oForm As New HyDrawCAD_EditSymbolPortName.frmEditPortName(oSymbol.ObjectId)
                oForm.Show()
                ' On the second pass this checks that Cancel, even with the name box ticked, left
                ' the port name hidden.
                Assert.False(oName.Visible)
                CType(oForm.Controls.Find("chkName", True)(0), CheckBox).Checked = True
                Invoke(oForm, oForm.GetType, If(bOK, "OK_Button_Click", "Cancel_Button_Click"), oForm, EventArgs.Empty)
            End Using
        Next
        ' Only the OK pass shows the name, and its text stays the stored P.
        Assert.True(oName.Visible)
        Assert.Equal("P", oName.TextString)
    End Sub

    <Fact>
    Public Sub AlignSymbolsbyBoundingBox_MovesOnlyAlongTheChosenAxis()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oBase As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        ' The moving symbol starts away from the base on both axes, so a move on the wrong axis
        ' would show in the position.
        Dim oMove As BlockReference = AddSymbol(oDoc, New Point3d(20, 7, 0))
        Dim oAlign As Type = GetType(HyDrawCAD_AlignSymbols.AlignSymbols)
        ' KMiddle = 3 matches the vertical centres, KRight = 4 the right edges.
        Invoke(Nothing, oAlign, "AlignSymbolsbyBoundingBox", oBase.ObjectId, New ObjectIdCollection({oMove.ObjectId}), 3)
        ' Base centre y = 0 + 4/2 = 2, and moving centre y = 7 + 2 = 9. The symbol shifts by -7 to
        ' y 0 while x stays 20.
        Assert.Equal(New Point3d(20, 0, 0), oMove.Position)
        Invoke(Nothing, oAlign, "AlignSymbolsbyBoundingBox", oBase.ObjectId, New ObjectIdCollection({oMove.ObjectId}), 4)
        ' Base right edge x = 10, and moving right edge x = 20 + 10 = 30. The symbol shifts by -20
        ' to x 0, and y keeps the 0 from the first call.
        Assert.Equal(New Point3d(0, 0, 0), oMove.Position)
    End Sub

    <Fact>
    Public Sub ChangeSymbolTextHeight_SolenoidTextSkipsItemAndAccessoryIDs()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oSymbol As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0), "Item#", 2.5, "SolenoidID", 2.5, "Function1", 2.5, "AccessoryID0", 2.5)
        Dim oCommand As New HyDrawCAD_ChangeTextHeight.ChangeTextHeight
        ' With only the third flag set and height "4", the solenoid texts SolenoidID and Function1
        ' change. Item# and AccessoryID0 keep 2.5 even though they sit on the same symbol.
        Invoke(oCommand, oCommand.GetType, "ChangeSymbolTextHeight", oDoc, New ObjectIdCollection({oSymbol.ObjectId}), False, False, True, False, "4", False)
        Assert.Equal(4, Height(oSymbol, "SolenoidID"))
        Assert.Equal(4, Height(oSymbol, "Function1"))
        Assert.Equal(2.5, Height(oSymbol, "Item#"))
        Assert.Equal(2.5, Height(oSymbol, "AccessoryID0"))
        ' With only the first flag set, Item# goes to 3. The solenoid text keeps the 4 from the
        ' first call, so the calls do not touch each other's attributes.
        Invoke(oCommand, oCommand.GetType, "ChangeSymbolTextHeight", oDoc, New ObjectIdCollection({oSymbol.ObjectId}), True, False, False, False, "3", False)
        Assert.Equal(3, Height(oSymbol, "Item#"))
        Assert.Equal(4, Height(oSymbol, "SolenoidID"))
    End Sub

    <Fact>
    Public Sub PurgePrice_ClearsPriceAndBooleanValuesOnly()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oSymbol As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        Dim oProperties As New Properties
        ' Price is a plain value, Checked is typed Boolean and Size is neither. These are the
        ' three cases the purge must tell apart.
        oProperties.AddProperty(New PropertySpec("Price", "Price", "120"))
        oProperties.AddProperty(New PropertySpec("Checked", "Checked", "True") With {.Datatype = PropertySpec.EnumDataType.Boolean})
        oProperties.AddProperty(New PropertySpec("Size", "Size", "DN50"))
        Dim oSymbolProperty As New SymbolProperty(oDoc)
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' An inserted symbol's Xrecord: the root the property sections are appended to.
            oSymbol.UpgradeOpen()
            ' The UpgradeOpen above puts the reference in write mode, which creating its extension
            ' dictionary needs.
            oSymbol.CreateExtensionDictionary()
            Dim oRecord As New Xrecord With {.Data = New ResultBuffer(New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<Symbol></Symbol>")))}
            CType(tr.GetObject(oSymbol.ExtensionDictionary, OpenMode.ForWrite), DBDictionary).SetAt("VESTHyDraw", oRecord)
            tr.AddNewlyCreatedDBObject(oRecord, True)
            ' The model properties are saved into the VESTHyDraw Xrecord just created under the
            ' symbol.
            oSymbolProperty.SaveModelProperties(tr.GetObject(oSymbol.ObjectId, OpenMode.ForWrite), oProperties)
            tr.Commit()
        End Using
        ' FStatus is not public, so it is fetched by name from the assembly that holds
        ' RemovePriceInfo. Activator is passed True so a non-public constructor can be used.
        Dim oStatusType As Type = GetType(HyDrawCAD_RemovePrice.RemovePriceInfo).Assembly.GetType("HyDrawCAD_RemovePrice.FStatus")
        Invoke(Nothing, oStatusType, "SetResourceManager", New VestLocalization.ResManager)
        Using oStatus As Form = Activator.CreateInstance(oStatusType, True)
            ' The status form's OK handler runs the purge, with no command or licence check in the
            ' path.
            Invoke(oStatus, oStatusType, "butOk_Click", oStatus, EventArgs.Empty)
        End Using
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            Dim oRead As Properties = oSymbolProperty.ReadModelProperties(tr.GetObject(oSymbol.ObjectId, OpenMode.ForRead))
            ' Properties come back in the order they were added: Price 120 and Checked True are
            ' cleared to empty, and Size keeps DN50.
            Assert.Equal({"", "", "DN50"}, Enumerable.Range(0, oRead.PropertyCount).Select(Function(i) CStr(oRead.Item(i).Value)))
        End Using
    End Sub

    <Fact>
    Public Sub ChangeTextHeightForChildItems_DividesByTheSubsystemScale()
        Dim oDoc As Document = Application.DocumentManager.Open(Nothing, False)
        Dim oSubSystem As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        ' The second symbol only lends its block definition. The child nested below is a new
        ' reference to that definition.
        Dim oChildBlock As BlockReference = AddSymbol(oDoc, New Point3d(0, 0, 0))
        Dim oChild As BlockReference
        Using tr As Transaction = oDoc.Database.TransactionManager.StartTransaction()
            ' The subsystem inserted at X scale 2, its definition holding a child with a solenoid ID.
            Dim oWrite As BlockReference = tr.GetObject(oSubSystem.ObjectId, OpenMode.ForWrite)
            ' Scale 2 on X and Y is the factor that the child's text height must be divided by.
            oWrite.ScaleFactors = New Scale3d(2, 2, 1)
            ' This XData replaces the valve XData from AddSymbol and marks the reference as a
            ' subsystem.
            oWrite.XData = New ResultBuffer(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), "VESTHyDraw"),
                                            New TypedValue(1004, System.Text.Encoding.UTF8.GetBytes("<Properties><Property InternalName=""IsSubSystem"" Value=""True"" /></Properties>")))
            ' The child sits inside the subsystem's definition, so it appears at the subsystem's
            ' scale.
            oChild = New BlockReference(New Point3d(1, 1, 0), oChildBlock.BlockTableRecord)
            CType(tr.GetObject(oSubSystem.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord).AppendEntity(oChild)
            tr.AddNewlyCreatedDBObject(oChild, True)
            Dim oAttribute As New AttributeReference With {.Tag = "SolenoidID", .TextString = "A", .Height = 2.5}
            oChild.AttributeCollection.AppendAttribute(oAttribute)
            tr.AddNewlyCreatedDBObject(oAttribute, True)
            tr.Commit()
        End Using
        Dim oCommand As New HyDrawCAD_ChangeTextHeight.ChangeTextHeight
        ' The last flag is True here. The requested 4 is divided by the subsystem's X scale of 2,
        ' so the child's SolenoidID ends at 2.
        Invoke(oCommand, oCommand.GetType, "ChangeSymbolTextHeight", oDoc, New ObjectIdCollection({oSubSystem.ObjectId}), False, False, True, False, "4", True)
        ' Shown at 2 x 2 = 4, the requested height.
        Assert.Equal(2, Height(oChild, "SolenoidID"))
    End Sub
End Class
