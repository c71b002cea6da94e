' Holds one shared instance each of three classes, visible across the assembly and created when
' the module is first used.
Imports ATVSTDrawings

Module UpgradeSupport
    Friend ATVSTDrawingsTLGeoTableData_definst As New TLGeoTableData
    Friend ATVSTDrawingsTLGeoTableDatum_definst As New TLGeoTableDatum
    Friend ATVDBSys2CoreclsGlobal_definst As New ATVDB2Exchanger.clsGlobal
End Module
