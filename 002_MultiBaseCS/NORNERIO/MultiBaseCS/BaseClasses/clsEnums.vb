Namespace NORNERIO.MultiBaseCS.BaseClasses
    Public Class clsEnums
        ''' <summary>Command numbers of the ribbon buttons; each is the Id of its button.</summary>
        Public Enum eMenuConstants
            cRibbon_Group_Config = 9001
            Reconnect_UDL = 9002
            Reconnect_Properties = 9003
            CreateTable = 9004
            Proxysettings = 9005
            ExportDataBase = 9006
            ImportDataBase_Web = 9007
            ImportDataBase_File = 9008
            UpdateLicense = 9009
            ShowHelp = 9010
        End Enum

        ''' <summary>Topics of the online help.</summary>
        Public Enum eHelpContext
            AllgemeinesBedienFenster_IV = 1
        End Enum
    End Class
End Namespace
