Namespace DAL_CustInfo
    ''' <summary>
    ''' The customer master's lookups under the names of the screens that repeat its checks.
    ''' </summary>
    Public Class clsDAL_PayMst : Inherits clsDAL_CustomerMaster : End Class
    Public Class clsDAL_TransferDetl : Inherits clsDAL_CustomerMaster : End Class
    Public Class clsDAL_MasterCreationForVendors : Inherits clsDAL_CustomerMaster : End Class
End Namespace
