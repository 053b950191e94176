Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.9.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CreateUCExpandedDialog() As Boolean
            Get
                Return CType(Me("CreateUCExpandedDialog"),Boolean)
            End Get
            Set
                Me("CreateUCExpandedDialog") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property EditUCExpandedDialog() As Boolean
            Get
                Return CType(Me("EditUCExpandedDialog"),Boolean)
            End Get
            Set
                Me("EditUCExpandedDialog") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CreateSlotExpandedDialog() As Boolean
            Get
                Return CType(Me("CreateSlotExpandedDialog"),Boolean)
            End Get
            Set
                Me("CreateSlotExpandedDialog") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property EditSlotExpandedDialog() As Boolean
            Get
                Return CType(Me("EditSlotExpandedDialog"),Boolean)
            End Get
            Set
                Me("EditSlotExpandedDialog") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("90")>  _
        Public Property NetPopupW() As Integer
            Get
                Return CType(Me("NetPopupW"),Integer)
            End Get
            Set
                Me("NetPopupW") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("118")>  _
        Public Property NetPopupH() As Integer
            Get
                Return CType(Me("NetPopupH"),Integer)
            End Get
            Set
                Me("NetPopupH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ShowAllNetsinPopup() As Boolean
            Get
                Return CType(Me("ShowAllNetsinPopup"),Boolean)
            End Get
            Set
                Me("ShowAllNetsinPopup") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ConstToCavity() As Boolean
            Get
                Return CType(Me("ConstToCavity"),Boolean)
            End Get
            Set
                Me("ConstToCavity") = value
            End Set
        End Property
       
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("$DEPTH")>  _
        Public Property MSDepth0() As String
            Get
                Return CType(Me("MSDepth0"),String)
            End Get
            Set
                Me("MSDepth0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDepth1() As String
            Get
                Return CType(Me("MSDepth1"),String)
            End Get
            Set
                Me("MSDepth1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDepth2() As String
            Get
                Return CType(Me("MSDepth2"),String)
            End Get
            Set
                Me("MSDepth2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDepth3() As String
            Get
                Return CType(Me("MSDepth3"),String)
            End Get
            Set
                Me("MSDepth3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDepth4() As String
            Get
                Return CType(Me("MSDepth4"),String)
            End Get
            Set
                Me("MSDepth4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDepth5() As String
            Get
                Return CType(Me("MSDepth5"),String)
            End Get
            Set
                Me("MSDepth5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDepth6() As String
            Get
                Return CType(Me("MSDepth6"),String)
            End Get
            Set
                Me("MSDepth6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("SLOT")>  _
        Public Property MSOperation0() As String
            Get
                Return CType(Me("MSOperation0"),String)
            End Get
            Set
                Me("MSOperation0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSOperation1() As String
            Get
                Return CType(Me("MSOperation1"),String)
            End Get
            Set
                Me("MSOperation1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSOperation2() As String
            Get
                Return CType(Me("MSOperation2"),String)
            End Get
            Set
                Me("MSOperation2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSOperation3() As String
            Get
                Return CType(Me("MSOperation3"),String)
            End Get
            Set
                Me("MSOperation3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSOperation4() As String
            Get
                Return CType(Me("MSOperation4"),String)
            End Get
            Set
                Me("MSOperation4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSOperation5() As String
            Get
                Return CType(Me("MSOperation5"),String)
            End Get
            Set
                Me("MSOperation5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSOperation6() As String
            Get
                Return CType(Me("MSOperation6"),String)
            End Get
            Set
                Me("MSOperation6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("$DIA")>  _
        Public Property MSDia0() As String
            Get
                Return CType(Me("MSDia0"),String)
            End Get
            Set
                Me("MSDia0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDia1() As String
            Get
                Return CType(Me("MSDia1"),String)
            End Get
            Set
                Me("MSDia1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDia2() As String
            Get
                Return CType(Me("MSDia2"),String)
            End Get
            Set
                Me("MSDia2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDia3() As String
            Get
                Return CType(Me("MSDia3"),String)
            End Get
            Set
                Me("MSDia3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDia4() As String
            Get
                Return CType(Me("MSDia4"),String)
            End Get
            Set
                Me("MSDia4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDia5() As String
            Get
                Return CType(Me("MSDia5"),String)
            End Get
            Set
                Me("MSDia5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSDia6() As String
            Get
                Return CType(Me("MSDia6"),String)
            End Get
            Set
                Me("MSDia6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("$WIDTH")>  _
        Public Property MSRemarks0() As String
            Get
                Return CType(Me("MSRemarks0"),String)
            End Get
            Set
                Me("MSRemarks0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSRemarks1() As String
            Get
                Return CType(Me("MSRemarks1"),String)
            End Get
            Set
                Me("MSRemarks1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSRemarks2() As String
            Get
                Return CType(Me("MSRemarks2"),String)
            End Get
            Set
                Me("MSRemarks2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSRemarks3() As String
            Get
                Return CType(Me("MSRemarks3"),String)
            End Get
            Set
                Me("MSRemarks3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSRemarks4() As String
            Get
                Return CType(Me("MSRemarks4"),String)
            End Get
            Set
                Me("MSRemarks4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSRemarks5() As String
            Get
                Return CType(Me("MSRemarks5"),String)
            End Get
            Set
                Me("MSRemarks5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MSRemarks6() As String
            Get
                Return CType(Me("MSRemarks6"),String)
            End Get
            Set
                Me("MSRemarks6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("12,7")>  _
        Public Property UCHeightMM() As String
            Get
                Return CType(Me("UCHeightMM"),String)
            End Get
            Set
                Me("UCHeightMM") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.5")>  _
        Public Property UCHeightINCH() As String
            Get
                Return CType(Me("UCHeightINCH"),String)
            End Get
            Set
                Me("UCHeightINCH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("UNDERCUT")>  _
        Public Property UCMSOperation0() As String
            Get
                Return CType(Me("UCMSOperation0"),String)
            End Get
            Set
                Me("UCMSOperation0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSOperation1() As String
            Get
                Return CType(Me("UCMSOperation1"),String)
            End Get
            Set
                Me("UCMSOperation1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSOperation2() As String
            Get
                Return CType(Me("UCMSOperation2"),String)
            End Get
            Set
                Me("UCMSOperation2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSOperation3() As String
            Get
                Return CType(Me("UCMSOperation3"),String)
            End Get
            Set
                Me("UCMSOperation3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSOperation4() As String
            Get
                Return CType(Me("UCMSOperation4"),String)
            End Get
            Set
                Me("UCMSOperation4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSOperation5() As String
            Get
                Return CType(Me("UCMSOperation5"),String)
            End Get
            Set
                Me("UCMSOperation5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSOperation6() As String
            Get
                Return CType(Me("UCMSOperation6"),String)
            End Get
            Set
                Me("UCMSOperation6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("$DEPTH")>  _
        Public Property UCMSDepth0() As String
            Get
                Return CType(Me("UCMSDepth0"),String)
            End Get
            Set
                Me("UCMSDepth0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDepth1() As String
            Get
                Return CType(Me("UCMSDepth1"),String)
            End Get
            Set
                Me("UCMSDepth1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDepth2() As String
            Get
                Return CType(Me("UCMSDepth2"),String)
            End Get
            Set
                Me("UCMSDepth2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDepth3() As String
            Get
                Return CType(Me("UCMSDepth3"),String)
            End Get
            Set
                Me("UCMSDepth3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDepth4() As String
            Get
                Return CType(Me("UCMSDepth4"),String)
            End Get
            Set
                Me("UCMSDepth4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDepth5() As String
            Get
                Return CType(Me("UCMSDepth5"),String)
            End Get
            Set
                Me("UCMSDepth5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDepth6() As String
            Get
                Return CType(Me("UCMSDepth6"),String)
            End Get
            Set
                Me("UCMSDepth6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("$DIA")>  _
        Public Property UCMSDia0() As String
            Get
                Return CType(Me("UCMSDia0"),String)
            End Get
            Set
                Me("UCMSDia0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDia1() As String
            Get
                Return CType(Me("UCMSDia1"),String)
            End Get
            Set
                Me("UCMSDia1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDia2() As String
            Get
                Return CType(Me("UCMSDia2"),String)
            End Get
            Set
                Me("UCMSDia2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDia3() As String
            Get
                Return CType(Me("UCMSDia3"),String)
            End Get
            Set
                Me("UCMSDia3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDia4() As String
            Get
                Return CType(Me("UCMSDia4"),String)
            End Get
            Set
                Me("UCMSDia4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDia5() As String
            Get
                Return CType(Me("UCMSDia5"),String)
            End Get
            Set
                Me("UCMSDia5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSDia6() As String
            Get
                Return CType(Me("UCMSDia6"),String)
            End Get
            Set
                Me("UCMSDia6") = value
            End Set
        End Property
       
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks0() As String
            Get
                Return CType(Me("UCMSRemarks0"),String)
            End Get
            Set
                Me("UCMSRemarks0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks1() As String
            Get
                Return CType(Me("UCMSRemarks1"),String)
            End Get
            Set
                Me("UCMSRemarks1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks2() As String
            Get
                Return CType(Me("UCMSRemarks2"),String)
            End Get
            Set
                Me("UCMSRemarks2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks3() As String
            Get
                Return CType(Me("UCMSRemarks3"),String)
            End Get
            Set
                Me("UCMSRemarks3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks4() As String
            Get
                Return CType(Me("UCMSRemarks4"),String)
            End Get
            Set
                Me("UCMSRemarks4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks5() As String
            Get
                Return CType(Me("UCMSRemarks5"),String)
            End Get
            Set
                Me("UCMSRemarks5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UCMSRemarks6() As String
            Get
                Return CType(Me("UCMSRemarks6"),String)
            End Get
            Set
                Me("UCMSRemarks6") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.FenleVio.My.MySettings
            Get
                Return Global.FenleVio.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
