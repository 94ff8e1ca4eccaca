' Stand-ins for the enums that the reports take from the maker's other libraries.
Namespace RALNETEC.DataAccess
    Public Enum enumLocationType
        AREA = 2
    End Enum
End Namespace

Namespace RALNETEC.Verification
    Public Enum ChallanRevenueHead
        ForesAmount = 1
        ARAMount = 2
        DevelpomentChargesAmount = 3
        OtherAmount = 4
    End Enum
End Namespace

Namespace RALNETEC.BPAMS
    Public Class clsEnums
        Public Enum DocRewerCommittee
            Drawing = 1
            Document = 2
            Common = 3
        End Enum
    End Class
End Namespace
