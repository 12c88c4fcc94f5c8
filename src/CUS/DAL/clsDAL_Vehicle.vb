Namespace CUS.DAL
    ''' <summary>
    ''' Vehicle kinds, known by their short description (CUS_tVehicleMst).
    ''' </summary>
    Public Class clsDAL_Vehicle : Inherits clsDAL_CusMaster
        Public Sub New()
            ' ShrtDescr is the key. The columns ShrtDescr and Descr go into the record XML.
            MyBase.New("CUS_tVehicleMst", "ShrtDescr", "ShrtDescr, Descr")
        End Sub

        Public Function FuncCUS_sSelVehicle(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String
            Return FnSelRecord(strShrtDescr)
        End Function

        Public Function Fn_schkInsShrtDescr(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String()
            ' Gives "0" when a vehicle kind already has this ShrtDescr, "-1" when it is free.
            Return FnChkFree(strShrtDescr)
        End Function

        Public Function Fn_schkModShrtDescr(ByVal strUniqueID As String, ByVal strShrtDescr As String) As String()
            ' Modify uses the held check: "-1" only when the record exists, the opposite sense of
            ' the insert check.
            Return FnChkHeld(strShrtDescr)
        End Function
    End Class
End Namespace
