' Detects which configured products are installed on the machine by looking for their Windows
' Installer product keys under HKEY_LOCAL_MACHINE, then reports their product groups, their
' versions and the updates applied to them. The constructor turns the ProductSetting data into two
' lookups, prodKeyList and patchLst, whose registry paths are relative to the Products key. The
' public Get methods then open that Products key through OpenRegKey and test each stored path.
' OpenRegKey keeps partial state in rmvdPart, so every caller resets it right after the call.
' HyDrawCAD and HLM 2021 entries take their build numbers from files in the install folder rather
' than from update subkeys.
Imports System.Configuration
Imports Microsoft.Win32
Imports ProductXML

Public Class ReadVESTProducts
    Private VESTProducts As List(Of String)
    Private VESTProductVersions As Dictionary(Of String, List(Of String))
    Private VESTProductUpdates As Dictionary(Of String, List(Of String()))

    Private regView As Integer
    Private localMacKey As RegistryKey
    ''' <summary>
    ''' Keys are {version name, relative install key path} arrays, and values are lists of {update
    ''' subkey path, update install info, build number}. Arrays compare by reference, so lookups
    ''' only work with the same key instance, which is why GetVESTProductUpdates walks Keys and
    ''' indexes with each one.
    ''' </summary>
    Private patchLst As Dictionary(Of String(), List(Of String()))
    Private mdToolsVrsns, mdTools7Vrsns, mdTools8Vrsns, MLMVrsns, HLMVrsns, HCADVrsns As List(Of String)

    ''' <summary>
    ''' Maps each trimmed version name to {lowercased install key path relative to keyName,
    ''' Version}. Only the first entry for a duplicate name is kept.
    ''' </summary>
    Private prodKeyList As New Dictionary(Of String, String())
    ''' <summary>
    ''' Installer product registrations for the LocalSystem SID (S-1-5-18). Every stored path is
    ''' made relative to this key.
    ''' </summary>
    Private keyName As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UserData\S-1-5-18\Products"
    ''' <summary>
    ''' Scratch state for OpenRegKey. It holds the trailing path segments still to be opened, and it
    ''' must be empty before each top-level call.
    ''' </summary>
    Private rmvdPart As String = String.Empty

    ''' <summary>
    ''' A failure in one version is caught inside the inner loop, so only that version is dropped. A
    ''' failure while enumerating products ends construction and leaves whatever lookups were built
    ''' so far.
    ''' </summary>
    Sub New(oproductsetting As ProductSetting)
        Try
            patchLst = New Dictionary(Of String(), List(Of String()))
            For Each oProduct As Object In oproductsetting.Products.Product
                Dim opuductVersions As ProductVersion() = oProduct.ProductVersion
                For count As Integer = 0 To opuductVersions.Count - 1
                    Try
                        Dim oProductVersion = opuductVersions(count)

                        Dim prodVrsn As String = oProductVersion.VersionName.Trim
                        Dim regPath As String = oProductVersion.RegistryPath

                        ' Versions without a name or a registry path are left out of both lookups,
                        ' so no Get method ever sees them.
                        If String.IsNullOrWhiteSpace(prodVrsn) OrElse String.IsNullOrWhiteSpace(regPath) Then Continue For

                        ' Lowercasing happens before RemoveParentKey, whose patterns are also
                        ' lowercased. For example,
                        ' "Computer\HKEY_LOCAL_MACHINE\SOFTWARE\...\Products\ABC" becomes "abc".
                        regPath = RemoveParentKey(regPath.Trim.ToLower)
                        If Not prodKeyList.ContainsKey(prodVrsn) Then prodKeyList.Add(prodVrsn, {regPath, oProductVersion.Version})

                        Dim patchDtl As New List(Of String())
                        ' These products get a Nothing patch list. GetVESTProductUpdates reads
                        ' their build numbers from files instead, so it never enumerates this
                        ' list.
                        If prodVrsn.ToLower.Contains("hydrawcad") OrElse prodVrsn.ToLower.Contains("hlm2021") Then
                            patchLst.Add({prodVrsn, regPath}, Nothing)
                        Else
                            If oProductVersion.Updates.Update IsNot Nothing Then
                                For Each oUpdate As Object In oProductVersion.Updates.Update
                                    If String.IsNullOrWhiteSpace(oUpdate.RegistryPath) OrElse String.IsNullOrWhiteSpace(oUpdate.UpdateInstallInfo) Then Continue For
                                    ' Update paths are stored relative to the product key. The
                                    ' original, un-lowercased product path is stripped here, so
                                    ' the match depends on the case of the configured text.
                                    Dim updtRegPath As String = oUpdate.RegistryPath.Replace(oProductVersion.RegistryPath + "\", String.Empty).Trim
                                    patchDtl.Add({updtRegPath, oUpdate.UpdateInstallInfo, oUpdate.Buildnumber})
                                Next
                            End If
                            ' Other versions enter patchLst only when at least one update has both
                            ' a registry path and install info.
                            If patchDtl.Count > 0 Then patchLst.Add({prodVrsn, regPath}, patchDtl)
                        End If
                    Catch
                    End Try
                Next
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Both replacements are plain substring removals, so the parent prefixes are removed wherever
    ''' they appear, not only at the start.
    ''' </summary>
    Private Function RemoveParentKey(keyPath As String) As String
        If String.IsNullOrWhiteSpace(keyPath) Then Return String.Empty
        keyPath = keyPath.Replace("Computer\HKEY_LOCAL_MACHINE\".Trim.ToLower, String.Empty)
        keyPath = keyPath.Replace(keyName.Trim.ToLower + "\", String.Empty)
        Return keyPath
    End Function

    ''' <summary>
    ''' Opens keyAdrs under parentKey, or under HKLM in the native registry view when no parent is
    ''' given. If the full path cannot be opened, trailing segments are moved into rmvdPart and a
    ''' shorter prefix is tried. Once a prefix opens, the saved tail is opened relative to it. Any
    ''' exception yields Nothing.
    ''' </summary>
    Private Function OpenRegKey(keyAdrs As String, Optional parentKey As RegistryKey = Nothing) As RegistryKey
        Dim baseKey As RegistryKey = Nothing
        Try
            If IsNothing(parentKey) Then
                Dim regView = If(Environment.Is64BitOperatingSystem, Microsoft.Win32.RegistryView.Registry64, Microsoft.Win32.RegistryView.Registry32)
                parentKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, regView)
                baseKey = parentKey
            End If
            ' The key is opened read-only (ReadSubTree), so nothing returned here can be written.
            Dim cKey = parentKey.OpenSubKey(keyAdrs, RegistryKeyPermissionCheck.ReadSubTree)
            If cKey IsNot Nothing Then
                ' A non-empty rmvdPart means this call is the shortened prefix. The tail is then
                ' opened beneath cKey, and cKey is closed because only the tail key is returned.
                If Not String.IsNullOrWhiteSpace(rmvdPart) Then
                    rmvdPart = rmvdPart.Replace("\" + keyAdrs, String.Empty)
                    rmvdPart = If(rmvdPart.StartsWith("\"), rmvdPart.Remove(0, 1), rmvdPart)
                    Dim tailKey = If(Not rmvdPart.Equals(String.Empty), OpenRegKey(rmvdPart, cKey), Nothing)
                    cKey.Close()
                    Return tailKey
                Else
                    Return cKey
                End If

            ElseIf Not keyAdrs.Contains("\") AndAlso Not parentKey.GetSubKeyNames.Contains(keyAdrs) Then
                Return Nothing
            End If
            ' For example, "a\b\c" that fails to open becomes a retry of "a\b" with rmvdPart "\c".
            Dim rmvedPrt As String = keyAdrs.Split("\").Last
            keyAdrs = keyAdrs.Replace("\" + rmvedPrt, String.Empty)
            If Not rmvdPart.Contains(rmvedPrt) Then rmvdPart = "\" + rmvedPrt + rmvdPart
            Return OpenRegKey(keyAdrs, parentKey)
        Catch
            Return Nothing
        Finally
            If baseKey IsNot Nothing Then baseKey.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns group names with no duplicates, chosen by substring tests in order: hydrawcad, mlm,
    ''' mdtools, hlm. A name matching several groups counts only for the first. If the Products key
    ''' is missing or has no subkeys, Exit Function skips the final Return, so the caller gets
    ''' Nothing instead of a list.
    ''' </summary>
    Public Function GetVESTProducts() As List(Of String)
        Dim productsKey As RegistryKey = Nothing
        Try
            VESTProducts = New List(Of String)

            productsKey = OpenRegKey(keyName)
            rmvdPart = String.Empty

            If productsKey Is Nothing OrElse productsKey.SubKeyCount < 1 Then Exit Function

            For Each prdVrsn In prodKeyList.Keys
                Try
                    Dim installKeyPath As String = prodKeyList(prdVrsn)(0)
                    Dim productVrsn As String = prodKeyList(prdVrsn)(1)
                    prdVrsn = prdVrsn.ToLower
                    ' The installed check is only whether the product's subkey exists. The key is
                    ' closed right away because nothing is read from it.
                    Dim prodKey As RegistryKey = productsKey.OpenSubKey(installKeyPath)
                    If prodKey Is Nothing Then Continue For
                    prodKey.Close()

                    If prdVrsn.Contains("hydrawcad") Then
                        If Not VESTProducts.Contains("HyDrawCAD") Then VESTProducts.Add("HyDrawCAD")
                    ElseIf prdVrsn.Contains("mlm") Then
                        If Not VESTProducts.Contains("MLM") Then VESTProducts.Add("MLM")
                    ElseIf prdVrsn.Contains("mdtools") Then
                        ' A three-character version starting with 7 or 8, such as "710" or "8.0",
                        ' goes to MDTools700 or MDTools800. Any other version, such as "9.1.2",
                        ' falls under MDTools.
                        If (productVrsn.First = "7" OrElse productVrsn.First = "8") AndAlso productVrsn.Length = 3 Then
                            If productVrsn.First = "7" AndAlso Not VESTProducts.Contains("MDTools700") Then
                                VESTProducts.Add("MDTools700")
                            ElseIf productVrsn.First = "8" AndAlso Not VESTProducts.Contains("MDTools800") Then
                                VESTProducts.Add("MDTools800")
                            End If
                        ElseIf Not VESTProducts.Contains("MDTools") Then
                            VESTProducts.Add("MDTools")
                        End If
                    ElseIf prdVrsn.Contains("hlm") Then
                        If Not VESTProducts.Contains("HLM") Then VESTProducts.Add("HLM")
                    End If
                Catch
                End Try
            Next
        Catch
        Finally
            If productsKey IsNot Nothing Then productsKey.Close()
        End Try

        Return VESTProducts
    End Function

    ''' <summary>
    ''' Uses the same existence test and grouping rules as GetVESTProducts, but collects distinct
    ''' Version strings per group. Only groups with at least one version appear in the result. It
    ''' also returns Nothing when the Products key cannot be used.
    ''' </summary>
    Public Function GetVESTProductVersions() As Dictionary(Of String, List(Of String))
        Dim productsKey As RegistryKey = Nothing
        Try
            VESTProductVersions = New Dictionary(Of String, List(Of String))
            mdTools7Vrsns = New List(Of String)
            MLMVrsns = New List(Of String)
            mdTools8Vrsns = New List(Of String)
            mdToolsVrsns = New List(Of String)
            HLMVrsns = New List(Of String)
            HCADVrsns = New List(Of String)
            productsKey = OpenRegKey(keyName)
            rmvdPart = String.Empty

            If productsKey Is Nothing OrElse productsKey.SubKeyCount < 1 Then Exit Function

            For Each prdVrsn In prodKeyList.Keys
                Try
                    Dim installKeyPath As String = prodKeyList(prdVrsn)(0)
                    Dim productVrsn As String = prodKeyList(prdVrsn)(1)
                    prdVrsn = prdVrsn.ToLower
                    Dim prodKey As RegistryKey = productsKey.OpenSubKey(installKeyPath)
                    If prodKey Is Nothing Then Continue For

                    If prdVrsn.Contains("hydrawcad") Then
                        If Not HCADVrsns.Contains(productVrsn) Then HCADVrsns.Add(productVrsn)
                    ElseIf prdVrsn.Contains("mlm") Then
                        If Not MLMVrsns.Contains(productVrsn) Then MLMVrsns.Add(productVrsn)
                    ElseIf prdVrsn.Contains("mdtools") Then
                        If (productVrsn.First = "7" OrElse productVrsn.First = "8") AndAlso productVrsn.Length = 3 Then
                            If productVrsn.First = "7" Then
                                If Not mdTools7Vrsns.Contains(productVrsn) Then mdTools7Vrsns.Add(productVrsn)
                            ElseIf productVrsn.First = "8" Then
                                If Not mdTools8Vrsns.Contains(productVrsn) Then mdTools8Vrsns.Add(productVrsn)
                            End If
                        Else
                            If Not mdToolsVrsns.Contains(productVrsn) Then mdToolsVrsns.Add(productVrsn)
                        End If
                    ElseIf prdVrsn.Contains("hlm") Then
                        If Not HLMVrsns.Contains(productVrsn) Then HLMVrsns.Add(productVrsn)
                    End If
                    prodKey.Close()
                Catch
                End Try
            Next

            If Not VESTProductVersions.ContainsKey("MLM") AndAlso MLMVrsns.Count > 0 Then VESTProductVersions.Add("MLM", MLMVrsns)
            If Not VESTProductVersions.ContainsKey("MDTools700") AndAlso mdTools7Vrsns.Count > 0 Then VESTProductVersions.Add("MDTools700", mdTools7Vrsns)
            If Not VESTProductVersions.ContainsKey("MDTools800") AndAlso mdTools8Vrsns.Count > 0 Then VESTProductVersions.Add("MDTools800", mdTools8Vrsns)
            If Not VESTProductVersions.ContainsKey("MDTools") AndAlso mdToolsVrsns.Count > 0 Then VESTProductVersions.Add("MDTools", mdToolsVrsns)
            If Not VESTProductVersions.ContainsKey("HLM") AndAlso HLMVrsns.Count > 0 Then VESTProductVersions.Add("HLM", HLMVrsns)
            If Not VESTProductVersions.ContainsKey("HyDrawCAD") AndAlso HCADVrsns.Count > 0 Then VESTProductVersions.Add("HyDrawCAD", HCADVrsns)
        Catch
        Finally
            If productsKey IsNot Nothing Then productsKey.Close()
        End Try

        Return VESTProductVersions
    End Function

    ''' <summary>
    ''' For each patchLst entry whose product key exists and has subkeys, this builds a list of
    ''' {update label, build} pairs. Entries with empty lists are left out. If the Products key
    ''' could not be opened, each OpenSubKey throws inside the inner Try, and the result stays
    ''' empty.
    ''' </summary>
    Public Function GetVESTProductUpdates() As Dictionary(Of String, List(Of String()))
        Dim productsKey As RegistryKey = Nothing
        Try
            VESTProductUpdates = New Dictionary(Of String, List(Of String()))

            productsKey = OpenRegKey(keyName)
            rmvdPart = String.Empty

            Dim prodKey As RegistryKey = Nothing
            Dim instalProps As RegistryKey = Nothing
            Dim patchDtl As List(Of String())
            Dim prodNm = String.Empty

            For Each ProdInfo In patchLst.Keys
                Try
                    patchDtl = New List(Of String())
                    prodNm = ProdInfo(0)
                    Dim regAdrs = ProdInfo(1)
                    prodKey = productsKey.OpenSubKey(regAdrs)
                    If prodKey Is Nothing OrElse prodKey.SubKeyCount < 1 Then Continue For

                    instalProps = prodKey.OpenSubKey("InstallProperties")
                    ' InstallLocation is joined directly with file names further on, so it is
                    ' expected to end with a backslash.
                    Dim instalLocn As String = instalProps.GetValue("InstallLocation")

                    If prodNm.ToLower.Contains("hydrawcad") Then
                        Dim prodVrsn As String = GetProductDetails(instalLocn)
                        ' Language "1033" labels the build "english", and any other Language value
                        ' labels it "italian".
                        If instalProps.GetValue("Language").ToString = "1033" Then
                            If Not prodVrsn.Equals(String.Empty) Then patchDtl.Add({"english", prodVrsn})
                        Else
                            If Not prodVrsn.Equals(String.Empty) Then patchDtl.Add({"italian", prodVrsn})
                        End If
                    Else
                        Dim prodVrsn As Integer = 0
                        ' Only HLM names are parsed. For example, "HLM2021" gives 2021. A name
                        ' that is not numeric after removing "hlm" throws, and the Catch then
                        ' skips that entry.
                        If prodNm.ToLower.Contains("hlm") Then prodVrsn = Convert.ToInt32(prodNm.ToLower.Replace("hlm", String.Empty).Trim)
                        If prodVrsn = 2021 Then
                            Dim dllfullPath = instalLocn + "HyDrawLibraryManager Utility.dll"
                            Dim assemblyName = "HyDrawLibraryManager_Utility.CUtility"
                            Dim assemblyProductVrsn = ReadAssembly(dllfullPath, assemblyName)
                            If Not assemblyProductVrsn.Equals(String.Empty) Then patchDtl.Add({String.Empty, assemblyProductVrsn})
                        Else
                            ' An update counts as applied when its relative subkey exists under
                            ' the product key. Its label is the configured install info, and a
                            ' missing build number becomes empty.
                            For Each patchInfo In patchLst(ProdInfo)
                                Dim patchKey As RegistryKey = prodKey.OpenSubKey(patchInfo(0))
                                If patchKey Is Nothing Then Continue For
                                patchKey.Close()
                                Dim patchVrsn = patchInfo(1).Trim
                                Dim buildNum = If(patchInfo(2), String.Empty).Trim
                                patchDtl.Add({patchVrsn, buildNum})
                            Next
                        End If
                    End If
                    ' Finally still runs on Continue For, so the InstallProperties and product
                    ' keys are closed on every path.
                    If Not VESTProductUpdates.ContainsKey(prodNm) AndAlso patchDtl.Count > 0 Then VESTProductUpdates.Add(prodNm, patchDtl)
                Catch ex As Exception
                Finally
                    If instalProps IsNot Nothing Then instalProps.Close()
                    If prodKey IsNot Nothing Then prodKey.Close()
                End Try
                patchDtl = Nothing
            Next
        Catch ex As Exception
        Finally
            If productsKey IsNot Nothing Then productsKey.Close()
        End Try

        Return VESTProductUpdates
    End Function

    ''' <summary>
    ''' Opens the configuration file that sits beside the HyDrawCAD DataInterface.dll in the install
    ''' folder and returns its HyDrawBuildVersion app setting. It returns Nothing when the file is
    ''' absent or the setting cannot be read.
    ''' </summary>
    Public Function GetProductDetails(instalLocn As String) As String
        Dim configFileFullPath = instalLocn + "HyDraw Bin\HyDrawCAD DataInterface.dll"
        Dim dllPathv = configFileFullPath
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(dllPathv)
            configFileFullPath = dllPathv + ".config"
            ' OpenExeConfiguration does not need the .config file to exist, so its presence is
            ' checked separately.
            If Not IO.File.Exists(configFileFullPath) Then Return Nothing

            Return config.AppSettings.Settings("HyDrawBuildVersion").Value
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the "Updates" value of the HyDrawVariable subkey, formatted as name@build entries
    ''' separated by "/". It appends the service pack and hotfix entries to spHFBuildList, with the
    ''' lowercased ProductName removed. For example, with ProductName "Prod", the value "Prod
    ''' SP1@1200/Prod Hotfix2@1250" adds {"sp1","1200"} and {"hotfix2","1250"}.
    ''' </summary>
    Private Sub ReadHyDrawUpdates(keyPath As String, ByRef spHFBuildList As List(Of String()))
        Try
            Dim productsKey = OpenRegKey(keyPath)
            rmvdPart = String.Empty
            If productsKey Is Nothing OrElse productsKey.SubKeyCount < 1 Then Exit Sub
            Dim prdtNm As String = productsKey.GetValue("ProductName")

            Dim hyDrawKey = OpenRegKey("HyDrawVariable", productsKey)
            If Not hyDrawKey Is Nothing Then
                If hyDrawKey.ValueCount > 0 Then
                    ' An entry without "@" makes updtDtls(1) throw. The Catch then ends the whole
                    ' loop, and entries already added are kept.
                    Dim appliedPatches = hyDrawKey.GetValue("Updates").ToString
                    Dim PtchArray = appliedPatches.Split(CChar("/"))
                    For Each patchVrsn In PtchArray
                        Dim updtDtls = patchVrsn.Split(CChar("@"))
                        Dim prodVrsn = updtDtls(0).Trim.ToLower
                        Dim buildVrsn = updtDtls(1).Trim
                        Dim nwPrdctVrsn As String
                        If prodVrsn.Contains("sp") Then
                            nwPrdctVrsn = prodVrsn.Replace(prdtNm.ToLower, String.Empty).Trim
                            spHFBuildList.Add({nwPrdctVrsn, buildVrsn})
                        ElseIf prodVrsn.Contains("hotfix") Then
                            nwPrdctVrsn = prodVrsn.Replace(prdtNm.ToLower, String.Empty).Trim
                            spHFBuildList.Add({nwPrdctVrsn, buildVrsn})
                        End If
                    Next
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Loads the assembly from its bytes into the current AppDomain and creates typeName through
    ''' late binding. It reads ProductBuildVersion, or BuildNumber if that fails. If neither can be
    ''' read, it returns an empty string.
    ''' </summary>
    Private Function ReadAssembly(asmblyFullPath As String, typeName As String) As String
        Dim tObj
        Dim prodVrsn As String
        Dim asmHandle As System.Runtime.Remoting.ObjectHandle
        Try
            Try
                Dim asm = AppDomain.CurrentDomain.Load(IO.File.ReadAllBytes(asmblyFullPath))
                tObj = asm.CreateInstance(typeName)
                prodVrsn = tObj.ProductBuildVersion.ToString + String.Empty
            Catch ex As Exception
                Try
                    ' This also covers CreateInstance returning Nothing when the type is missing:
                    ' both property reads throw, and an empty string is returned.
                    prodVrsn = tObj.BuildNumber.ToString + String.Empty
                Catch
                    Return String.Empty
                End Try
            End Try
        Finally
            tObj = Nothing
            asmHandle = Nothing
        End Try
        Return prodVrsn
    End Function
End Class
