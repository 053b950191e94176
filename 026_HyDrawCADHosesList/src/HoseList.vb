Imports System.Collections.Generic
Imports System.Text
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports HyDrawCAD2024_Utility
Imports VestLocalization
Imports HyDrawCAD_CommonFunction.CCommand

''' <summary>
''' Orders strings in natural order: each string is cut into runs of digits and runs of non-digits,
''' and the runs are compared pairwise from the left, so "a9" sorts before "a10" because the digit
''' runs 9 and 10 are compared as integers rather than as text.
''' </summary>
Public Class CustomComparator
    Implements IComparer

    ''' <summary>
    ''' Returns negative, zero or positive as x sorts before, with or after y. Both arguments are
    ''' cast to String, so non-string items cannot be sorted with this comparer.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim pszString1 As String = x
        ' A Nothing on either side makes the pair compare equal, so such items keep no defined
        ' place in a sort.
        If pszString1 = Nothing Then
            Return 0
        End If
        Dim pszString2 As String = y

        If pszString2 = Nothing Then
            Return 0
        End If
        Dim nStringLength1, nStringLength2 As Integer
        nStringLength1 = pszString1.Length
        nStringLength2 = pszString2.Length
        Dim nCount1, nCount2 As Integer
        nCount1 = 0
        nCount2 = 0

        ' Each pass consumes exactly one run from each string and compares the two runs. The loop
        ' stops as soon as either string is used up.
        While nCount1 < nStringLength1 And nCount2 < nStringLength2

            Dim chr1, chr2 As Char
            chr1 = pszString1.Chars(nCount1)
            chr2 = pszString2.Chars(nCount2)

            ' The buffers are sized from the whole string length, so any run fits. They are
            ' rebuilt for every run pair.
            Dim buf1(nStringLength1) As Char
            Dim buf1_i As Integer = 0
            Dim buf2(nStringLength2) As Char
            Dim buf2_i As Integer = 0

            ' Collects characters while each next character has the same digit-or-not kind as the
            ' run's first character. For "ab12", the first pass takes "ab" and stops at the 1.
            Do
                buf1(buf1_i) = chr1
                buf1_i += 1
                nCount1 += 1
                If nCount1 < nStringLength1 Then
                    chr1 = pszString1.Chars(nCount1)
                Else
                    Exit Do
                End If
            Loop While (Char.IsDigit(chr1) = Char.IsDigit(buf1(0)))

            Do
                buf2(buf2_i) = chr2
                buf2_i += 1
                nCount2 += 1
                If nCount2 < nStringLength2 Then
                    chr2 = pszString2.Chars(nCount2)
                Else
                    Exit Do
                End If
            Loop While (Char.IsDigit(chr2) = Char.IsDigit(buf2(0)))

            Dim str1 As String = New String(buf1)
            Dim str2 As String = New String(buf2)
            Dim nResult As Integer
            ' Runs are compared as numbers only when both are digit runs. A digit run against a
            ' text run, or two text runs, falls back to String.CompareTo.
            If Char.IsDigit(buf1(0)) And Char.IsDigit(buf2(0)) Then
                Dim num1, num2 As Integer
                num1 = Integer.Parse(str1)
                num2 = Integer.Parse(str2)
                nResult = num1.CompareTo(num2)
            Else
                nResult = str1.CompareTo(str2)
            End If
            If nResult <> 0 Then
                Return nResult
            End If
        End While
        ' All compared runs were equal up to the end of the shorter string, so the shorter one
        ' sorts first. For example, "a1" against "a1b" yields 2 - 3 = -1.
        Return nStringLength1 - nStringLength2
    End Function
End Class


''' <summary>
''' Hosts the HyDrawHoseList command and the reader for the hose list's column layout.
''' </summary>
Public Class HoseList

    ''' <summary>
    ''' Created on each command run and handed to FHoseList before the window instance is requested,
    ''' so the window's texts come from it.
    ''' </summary>
    Private oResManager As ResManager

    <CommandMethod("HyDrawHoseList")> _
    Public Sub CreateHoseList()
        ' The licence check runs before anything touches the drawing, and a failed check ends the
        ' command silently.
        Dim oLicChk As New HyDrawCAD2024_LicenseCheck.CLicenseCheck
        Dim sPr As String = System.String.Empty
        If oLicChk.CheckLicenseOnCommandRun(sPr) = False Then
            oLicChk = Nothing
            Exit Sub
        End If
        oLicChk = Nothing
        ' With no active document, there is nothing to select from.
        If Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument Is Nothing Then
            Exit Sub
        End If
        oResManager = New ResManager
        Dim HosesIDsSet As ObjectIdCollection
        HosesIDsSet = Nothing
        ' SelectHoses receives the active document and fills HosesIDsSet. A False return ends the
        ' command without a message.
        If SelectHoses(Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument, HosesIDsSet) = False Then
            Exit Sub
        End If

        ' An empty selection is reported to the user in a localized message box instead of opening
        ' an empty list.
        If HosesIDsSet.Count = 0 Then
            MsgBox(oResManager.GetString("NoHoseSelected"), MsgBoxStyle.OkOnly Or MsgBoxStyle.ApplicationModal, oResManager.GetString("CreateHoseAssemblyList"))
            Exit Sub
        End If
        ' Must come before GetInstance so the form has its resource manager when it is built.
        FHoseList.SetResourceManager(oResManager)

        Dim oProjList As FHoseList = FHoseList.GetInstance(HosesIDsSet)
        ' GetInstance can return Nothing, and then no window is shown.
        If oProjList Is Nothing Then
            Exit Sub
        End If

        ' The window is modeless, so the command returns while the list stays open. Clearing the
        ' local reference does not close the window.
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(oProjList)
        oProjList = Nothing

    End Sub

    ''' <summary>
    ''' Reads the lists settings XML and returns the columns of the HoseAssemblyList's default
    ''' format as a Collection. Each column's Name is the item and its InternalName is the key.
    ''' Returns Nothing when the file cannot be deserialized, the list or its default format is not
    ''' found, or the format has no columns.
    ''' </summary>
    Public Function GetHoseListColumns() As Collection
        Dim oListSettings As New ListSettings
        Dim oListSerialize As New System.Xml.Serialization.XmlSerializer(GetType(ListSettings))
        Dim streamReader As System.IO.StreamReader
        Dim XmlFile As String

        Dim oCU As New CUtility
        ' The path to the settings file comes from CUtility.ListsSettingsFile.
        XmlFile = oCU.ListsSettingsFile
        streamReader = New System.IO.StreamReader(XmlFile)
        Try
            ' Any deserialization error, such as malformed XML or an element mismatch, is
            ' swallowed and reported to the caller only as Nothing.
            oListSettings = CType(oListSerialize.Deserialize(streamReader), ListSettings)
        Catch
            Return Nothing
        Finally
            streamReader.Close()
        End Try
        ' Uses the default indexed property of Lists, which matches ListName case-insensitively
        ' and yields Nothing when no list has that name.
        If oListSettings.Lists("HoseAssemblyList") Is Nothing Then
            Return Nothing
        End If
        Dim sDefaultlist As String
        sDefaultlist = oListSettings.Lists("HoseAssemblyList").DefaultFormat
        Dim oFormat As Formats = Nothing
        Dim oListFormats As Formats() = oListSettings.Lists("HoseAssemblyList").Format
        For i As Integer = 0 To oListFormats.Length - 1
            ' Format names are matched after trimming both sides but case-sensitively, so
            ' "Standard " matches "Standard" but "standard" does not.
            If oListFormats(i).Name.Trim = sDefaultlist.Trim Then
                oFormat = oListFormats(i)
                Exit For
            End If
        Next
        Try
            Dim oColumns As Collection = Nothing
            If Not oFormat Is Nothing Then
                If Not oFormat.Columns Is Nothing Then
                    oColumns = New Collection
                    For j As Integer = 0 To oFormat.Columns.Length - 1
                        ' Collection keys must be unique, so two columns with the same
                        ' InternalName throw here. The Catch below then turns that into a Nothing
                        ' result.
                        oColumns.Add(oFormat.Columns(j).Name, oFormat.Columns(j).InternalName)
                    Next
                End If
            End If
            Return oColumns
        Catch
            Return Nothing
        End Try

    End Function
End Class
<Serializable(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Partial Public Class ListSettings
    ''' <summary>
    ''' Starts as an empty Lists object, so the property is not Nothing before deserialization fills
    ''' it.
    ''' </summary>
    Private itemsField As Lists = New Lists

    <System.Xml.Serialization.XmlElementAttribute("Lists", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Lists() As Lists
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As Lists)
            Me.itemsField = value
        End Set
    End Property
End Class

<Serializable(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Lists
    ''' <summary>
    ''' Backing array for all List elements. It stays Nothing until the XML supplies entries or
    ''' AddFormats is called.
    ''' </summary>
    Private itemsLists() As ListFormats

    <System.Xml.Serialization.XmlElementAttribute("List", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Formats() As ListFormats()
        Get
            Return Me.itemsLists
        End Get
        Set(ByVal value As ListFormats())
            Me.itemsLists = value
        End Set
    End Property

    ''' <summary>
    ''' Looks up a list by name. Both sides are upper-cased with the invariant culture, so
    ''' "hoseassemblylist" finds "HoseAssemblyList". The first match wins.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Formats(ByVal oListName As String) As ListFormats
        Get
            Dim i As Integer
            Dim oRetValue As ListFormats

            For i = 0 To itemsLists.Length - 1
                If Me.itemsLists(i).ListName.ToUpperInvariant() = oListName.ToUpperInvariant Then
                    oRetValue = Me.itemsLists(i)
                    Exit For
                End If
            Next

            ' Stays Nothing when no ListName matches.
            Return oRetValue
        End Get
        Set(ByVal value As ListFormats)
            Dim i As Integer

            ' Unlike the getter, the setter does not stop at the first match. It replaces every
            ' entry whose name matches.
            For i = 0 To itemsLists.Length - 1
                If Me.itemsLists(i).ListName.ToUpperInvariant() = oListName.ToUpperInvariant Then
                    Me.itemsLists(i) = value
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' The list of that name, as Formats(name) gives it: a default property can't overload the
    ''' array property Formats, so the lookup by name is the default under this name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal oListName As String) As ListFormats
        Get
            Return Formats(oListName)
        End Get
    End Property
    ''' <summary>
    ''' Appends one list by growing the array one slot at a time, creating it on first use.
    ''' </summary>
    Friend Sub AddFormats(ByVal Format As ListFormats)
        If itemsLists Is Nothing Then
            ReDim itemsLists(0)
            itemsLists(0) = Format
        Else
            ReDim Preserve itemsLists(itemsLists.Length)
            itemsLists(itemsLists.Length - 1) = Format
        End If
    End Sub
End Class
<Serializable(), _
   System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
   System.Diagnostics.DebuggerStepThroughAttribute(), _
   System.ComponentModel.DesignerCategoryAttribute("code"), _
   System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class ListFormats
    Private formatField() As Formats
    ''' <summary>
    ''' mvarLists holds the ListName attribute, and mvarDefaultFormat holds the name of the Format
    ''' entry used by default.
    ''' </summary>
    Private mvarDefaultFormat, mvarLists As String

    <System.Xml.Serialization.XmlElementAttribute("Format", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Format() As Formats()
        Get
            Return Me.formatField
        End Get
        Set(ByVal value As Formats())
            Me.formatField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("ListName")> _
    Public Property ListName() As String
        Get
            Return Me.mvarLists
        End Get
        Set(ByVal value As String)
            Me.mvarLists = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("DefaultFormat")> _
    Public Property DefaultFormat() As String
        Get
            Return Me.mvarDefaultFormat
        End Get
        Set(ByVal value As String)
            Me.mvarDefaultFormat = value
        End Set
    End Property
    ''' <summary>
    ''' Appends a format. The very first format added also becomes DefaultFormat, and later
    ''' additions leave the default alone.
    ''' </summary>
    Friend Sub AddFormat(ByVal Format As Formats)
        If formatField Is Nothing Then
            ReDim formatField(0)
            formatField(0) = Format
            mvarDefaultFormat = Format.Name
        Else
            ReDim Preserve formatField(formatField.Length)
            formatField(formatField.Length - 1) = Format
        End If
    End Sub
End Class
<Serializable(), _
   System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
   System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Formats
    ''' <summary>
    ''' Backing array for the Column items of the Columns XML array. AddColumn and RemoveColumn
    ''' resize it in place.
    ''' </summary>
    Private columnsField() As Columns
    Private nameField As String
    Private mvrHeaderunit As Boolean
    Private mvrUpperCase As Boolean
    Private mvrTextSizeInch As String
    Private mvrTextSizeMM As String
    Private mvrHeading As String
    Private mvrAscending As Boolean
    Private mvrTemplatepath As String
    Private mvrStartRow As String
    Private mvrStartColumn As String

    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlArrayItemAttribute("Column", GetType(Columns), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
   Public Property Columns() As Columns()
        Get
            Return Me.columnsField
        End Get
        Set(ByVal value As Columns())
            Me.columnsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Name")> _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("HeaderUnit")> _
    Public Property HeaderUnit() As Boolean
        Get
            Return Me.mvrHeaderunit
        End Get
        Set(ByVal value As Boolean)
            Me.mvrHeaderunit = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("UpperCase")> _
    Public Property UpperCase() As Boolean
        Get
            Return Me.mvrUpperCase
        End Get
        Set(ByVal value As Boolean)
            Me.mvrUpperCase = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("TextSizeInch")> _
    Public Property TextSizeInch() As String
        Get
            Return Me.mvrTextSizeInch
        End Get
        Set(ByVal value As String)
            Me.mvrTextSizeInch = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("TextSizeMM")> _
    Public Property TextSizeMM() As String
        Get
            Return Me.mvrTextSizeMM
        End Get
        Set(ByVal value As String)
            Me.mvrTextSizeMM = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Heading")> _
    Public Property Heading() As String
        Get
            Return Me.mvrHeading
        End Get
        Set(ByVal value As String)
            Me.mvrHeading = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("Ascending")> _
   Public Property Ascending() As Boolean
        Get
            Return Me.mvrAscending
        End Get
        Set(ByVal value As Boolean)
            Me.mvrAscending = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("TemplatePath")> _
    Public Property TemplatePath() As String
        Get
            Return Me.mvrTemplatepath
        End Get
        Set(ByVal value As String)
            Me.mvrTemplatepath = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("StartRow")> _
    Public Property StartRow() As String
        Get
            Return Me.mvrStartRow
        End Get
        Set(ByVal value As String)
            Me.mvrStartRow = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("StartColumn")> _
    Public Property StartColumn() As String
        Get
            Return Me.mvrStartColumn
        End Get
        Set(ByVal value As String)
            Me.mvrStartColumn = value
        End Set
    End Property
    ''' <summary>
    ''' Appends a column at the end. It reads columnsField.Length, so the array must already exist.
    ''' </summary>
    Public Sub AddColumn(ByVal oCol As Columns)
        Dim i As Integer = columnsField.Length
        ReDim Preserve columnsField(UBound(columnsField) + 1)
        columnsField(i) = oCol
    End Sub
    ''' <summary>
    ''' Removes the column at quantityIndex by shifting every later column down one slot and then
    ''' dropping the last slot. For example, [A, B, C] with index 1 becomes [A, C].
    ''' </summary>
    Public Sub RemoveColumn(ByVal quantityIndex As Integer)
        Dim bound As Integer = columnsField.Length
        For I As Integer = quantityIndex To UBound(columnsField) - 1
            columnsField(I) = columnsField(I + 1)
        Next
        ReDim Preserve columnsField(UBound(columnsField) - 1)
    End Sub
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class Columns
    ''' <summary>
    ''' mvrcolAlignment holds the raw alignment text from the XML. IntColAlignment turns it into a
    ''' numeric code.
    ''' </summary>
    Private mvrItemID, mvrQuan, mvrname, mvrInternalName, mvrcolAlignment As String
    Private mvarIsDesignProperty As Boolean = False
    ''' <summary>
    ''' Widths of zero or less count as unset in GetWidthinCurrentUnit, which then falls back to the
    ''' other unit or a default.
    ''' </summary>
    Private mvrcolWidthIN, mvrcolWidthMM As Double

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property IsDesignProperty() As Boolean
        Get
            Return Me.mvarIsDesignProperty
        End Get
        Set(ByVal value As Boolean)
            Me.mvarIsDesignProperty = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String
        Get
            Return Me.mvrname
        End Get
        Set(ByVal value As String)
            Me.mvrname = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property InternalName() As String
        Get
            Return Me.mvrInternalName
        End Get
        Set(ByVal value As String)
            Me.mvrInternalName = value
        End Set
    End Property


    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property ColAlignment() As String
        Get
            Return Me.mvrcolAlignment
        End Get
        Set(ByVal value As String)
            Me.mvrcolAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the alignment text to 0 (LEFT), 1 (CENTER) or 2 (RIGHT), comparing in upper case with
    ''' en-US rules so that "center" also matches. Any other text gives 0, the same as LEFT.
    ''' </summary>
    Public ReadOnly Property IntColAlignment() As String
        Get
            Dim oCultureInfo As New System.Globalization.CultureInfo("en-US")

            If Me.mvrcolAlignment.ToUpper(oCultureInfo) = "LEFT" Then
                Return 0
            ElseIf Me.mvrcolAlignment.ToUpper(oCultureInfo) = "CENTER" Then
                Return 1
            ElseIf Me.mvrcolAlignment.ToUpper(oCultureInfo) = "RIGHT" Then
                Return 2
            End If
            Return 0
        End Get
    End Property


    <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property ColWidthIN() As Double
        Get
            Return Me.mvrcolWidthIN
        End Get
        Set(ByVal value As Double)
            Me.mvrcolWidthIN = value
        End Set
    End Property


    <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property ColWidthMM() As Double
        Get
            Return Me.mvrcolWidthMM
        End Get
        Set(ByVal value As Double)
            Me.mvrcolWidthMM = value
        End Set
    End Property
    ''' <summary>
    ''' Prefers the width stored for the requested unit. If that is unset, it converts the other
    ''' unit's width at 25.4 mm per inch. If both are unset, it returns 1.5 for inches or 40 for
    ''' millimetres.
    ''' </summary>
    Public Function GetWidthinCurrentUnit(ByVal CurrentUnit As Settings.EnumUnitType) As Double
        If CurrentUnit = Settings.EnumUnitType.Inch Then
            If mvrcolWidthIN > 0 Then
                Return mvrcolWidthIN
            Else
                If mvrcolWidthMM > 0 Then
                    ' Converts millimetres to inches, rounded to 2 decimals. For example, 50 mm
                    ' gives 50 / 25.4 = 1.9685, which rounds to 1.97.
                    Return Math.Round(mvrcolWidthMM / 25.4, 2)
                Else
                    Return 1.5
                End If
            End If
        Else
            If mvrcolWidthMM > 0 Then
                Return mvrcolWidthMM
            Else
                If mvrcolWidthIN > 0 Then
                    ' Converts inches to millimetres, rounded to 1 decimal. For example, 2 in
                    ' gives 50.8 mm.
                    Return Math.Round(mvrcolWidthIN * 25.4, 1)
                Else
                    Return 40
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Writes only the field for the given unit and leaves the other unit's stored width unchanged.
    ''' A later read in the other unit therefore still returns its own older value whenever that
    ''' value is positive.
    ''' </summary>
    Public Function SetWidthInCurrentUnit(ByVal CurrentUnit As Settings.EnumUnitType, ByVal Value As Double) As Double
        If CurrentUnit = Settings.EnumUnitType.Inch Then
            mvrcolWidthIN = Value
        Else
            Try
                If Value.ToString = "" Then
                    mvrcolWidthMM = 25.4
                Else
                    mvrcolWidthMM = Value
                End If
            Catch ex As System.Exception
            End Try
        End If
    End Function
End Class
