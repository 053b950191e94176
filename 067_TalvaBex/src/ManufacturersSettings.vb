Imports System.Xml.Serialization
''' <summary>
''' The online data-access settings (OnlineDataAccessSettings.xml in CUtility.LocalSettingsPath):
''' the manufacturers of the online library, each marked IsChecked when the user searches it.
''' </summary>
<XmlRoot("OnlineDataAccessSettings")>
Public Class ManufacturersSettings
    Public Manufacturers As New Manufacturers
End Class

Public Class Manufacturers
    <XmlElement("Manufacturer")>
    Public ManufacturerNames As New List(Of Manufacturer)

    Public ReadOnly Property Count As Integer
        Get
            Return ManufacturerNames.Count
        End Get
    End Property
End Class

Public Class Manufacturer
    <XmlAttribute> Public Name As String = String.Empty
    <XmlAttribute> Public IsChecked As Boolean
End Class

''' <summary>
''' The manufacturers dialog of the online data access: lists the manufacturers of the settings
''' file with their check marks and saves the user's choice back to it.
''' </summary>
Public Class ManufacturerNames
    Private ReadOnly SettingsFile As String = New HyDrawCAD2024_Utility.CUtility().LocalSettingsPath & "\OnlineDataAccessSettings.xml"

    Public Sub New(ByVal HyDrawSerialNo As String, ByVal IsUserOnlineData As Boolean)
    End Sub

    Public Sub ShowSettingsOption()
        Dim oSerializer As New XmlSerializer(GetType(ManufacturersSettings))
        Dim oSettings As New ManufacturersSettings
        If IO.File.Exists(SettingsFile) Then
            Using oReader As New IO.StreamReader(SettingsFile)
                oSettings = CType(oSerializer.Deserialize(oReader), ManufacturersSettings)
            End Using
        End If
        Using oForm As New Form With {.Text = "Data Access Settings", .StartPosition = FormStartPosition.CenterParent}
            Dim oList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
            Dim oOK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            For Each oName In oSettings.Manufacturers.ManufacturerNames
                oList.Items.Add(oName.Name, oName.IsChecked)
            Next
            oForm.Controls.AddRange(New Control() {oList, oOK})
            oForm.AcceptButton = oOK
            If oForm.ShowDialog() <> DialogResult.OK Then Return
            For i = 0 To oList.Items.Count - 1
                oSettings.Manufacturers.ManufacturerNames(i).IsChecked = oList.GetItemChecked(i)
            Next
        End Using
        Using oWriter As New IO.StreamWriter(SettingsFile)
            oSerializer.Serialize(oWriter, oSettings)
        End Using
    End Sub
End Class
