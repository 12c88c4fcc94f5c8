Namespace DAL_CustInfo
    ''' <summary>
    ''' clsDAL_CustomerMaster under the name the pay master screen uses.
    ''' </summary>
    Public Class clsDAL_PayMst : Inherits clsDAL_CustomerMaster : End Class

    ''' <summary>
    ''' clsDAL_CustomerMaster under the name the transfer and deputation screens use.
    ''' </summary>
    Public Class clsDAL_TransferDetl : Inherits clsDAL_CustomerMaster : End Class

    ''' <summary>
    ''' clsDAL_CustomerMaster under the name the vendor master screen uses.
    ''' </summary>
    Public Class clsDAL_MasterCreationForVendors : Inherits clsDAL_CustomerMaster : End Class
End Namespace
