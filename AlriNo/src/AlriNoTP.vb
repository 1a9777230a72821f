Imports ClsB_Base

''' <summary>
''' Third-party (distributor) details of this installation. Before the base is set only the
''' application settings (appSettings) are there; after [Global].SetBase the keys of CONFIG.XML
''' count too, which is why MainWpf calls it both before and after.
''' A key that is not set leaves the vendor value as it is.
''' </summary>
Public Module AlriNoTP

    Public Sub SetTerzeParti()
        ClsB_Base.IO.XMLConfSet_Element(GlobalIOMode.Input, "VENDOR_DISTRIBUTORE", [Global].VENDOR_DISTRIBUTORE)
        ClsB_Base.IO.XMLConfSet_Element(GlobalIOMode.Input, "VENDOR_NAME", [Global].VENDOR_NAME)
        ClsB_Base.IO.XMLConfSet_Element(GlobalIOMode.Input, "VENDOR_SITE", [Global].VENDOR_SITE)
        ClsB_Base.IO.XMLConfSet_Element(GlobalIOMode.Input, "VENDOR_EMAIL", [Global].VENDOR_EMAIL)
        ClsB_Base.IO.XMLConfSet_Element(GlobalIOMode.Input, "VENDOR_GEANETCLONE", [Global].VENDOR_GEANETCLONE)
    End Sub

End Module
