''' <summary>
''' Holds fixed identifier strings in GUID form, grouped by prefix into eight sets (Cav, Oring,
''' Slot, UC, Emboss, Manifold, Net, XPilot), each set giving one class, one interface and one
''' events value. Every value is a compile-time constant, so nothing here computes or changes them
''' at run time. The single Boolean constant at the end is set to True and acts as a compile-time
''' switch for whether the program may calculate the maximum longest leg in the network itself.
''' </summary>
Module ComClassGUIDs
    'The GUIDs are for communication with other applications. Do not change unless the interface to me changes!
    Public Const CavClassId = "80cd85a6-e0c5-4c07-b009-7785bc436c8a"
    Public Const CavInterfaceId = "9685fc13-b5be-41be-8b44-38b4b01c75e8"
    Public Const CavEventsId = "ffeb1107-c2d3-45a4-a070-a7d7eea941ee"

    ''' <summary>
    ''' Each later group repeats the Cav group's Class, Interface, Events order, and all 24 values
    ''' are distinct GUID strings.
    ''' </summary>
    Public Const OringClassId = "ef9a2c58-fa67-4f22-9123-8d07ca259da7"
    Public Const OringInterfaceId = "6c6f78bd-be79-4184-937c-d1234a012a94"
    Public Const OringEventsId = "0e8bfc7f-74b9-46f3-8b37-13cc4426d8cb"

    Public Const SlotClassId = "2588e65c-53cf-48c3-b563-f620af135c63"
    Public Const SlotInterfaceId = "6e4f0a11-a594-4141-8870-86782560a757"
    Public Const SlotEventsId = "b9dc0a03-be18-4735-bf6a-ec94997f5757"

    Public Const UCClassId = "7e92eae2-aa33-46e0-9ae9-750178261fd0"
    Public Const UCInterfaceId = "488d7249-2189-46ca-8967-8aec35f95de4"
    Public Const UCEventsId = "cafa410c-70a3-4d2c-a9f5-e4d1b1c6de92"

    Public Const EmbossClassId = "26fbccc4-e2bc-48e7-a862-2294f6a03eac"
    Public Const EmbossInterfaceId = "440b5c53-2dfa-4c25-8142-f494f04620a6"
    Public Const EmbossEventsId = "c07a4fd4-9721-4176-910e-38da055ee822"

    Public Const ManifoldClassId = "3e4694ef-5845-4400-b216-84da07ccdc2f"
    Public Const ManifoldInterfaceId = "a4facdb5-9d28-4971-9d24-e40ec824450f"
    Public Const ManifoldEventsId = "7c447792-d164-4225-a98a-b0c477ae5790"

    Public Const NetClassId = "488e8949-c482-4098-921c-bd9f82b766be"
    Public Const NetInterfaceId = "f11e1762-12df-4b52-9cb1-e758d3eade5a"
    Public Const NetEventsId = "c1aab248-ba7e-4ae3-90a2-3827a8034f17"

    Public Const XPilotClassId = "77e3a7a0-5600-47c7-9f4a-2694d62dd782"
    Public Const XPilotInterfaceId = "840e82df-0643-4600-9d10-94ae0af51048"
    Public Const XPilotEventsId = "5b669fcc-84b8-4ef2-8596-3c59168e7339"

    'The maximum longest leg in the network may be calculated by the program
    Public Const CALCULATEMAXLSDEPTH As Boolean = True
End Module
