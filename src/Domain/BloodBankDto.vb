Namespace Cylaza.Mediware.CAS.Domain

    Public Class BloodBankParamSetingDTO
        ''' <summary>
        ''' Read from bb_parameter's bag_generation_type; Nothing when the HoCode has no parameter
        ''' row.
        ''' </summary>
        Public Property BagGenerationType As String
    End Class

    Public Class BloodBankComponentSeperationHEADERDto
        Public Property BleedCode As String
        Public Property Category As String
        Public Property ProcessBy As String
        Public Property ProcessCode As String
        ''' <summary>
        ''' Bound as the entry's date, which the save casts to a SQL date.
        ''' </summary>
        Public Property ProcessDate As Date
        Public Property Suppler As String
        Public Property UserCode As String
        Public Property ComponentList As List(Of BloodBankComponentSeperationDETAILDto)
    End Class

    Public Class BloodBankComponentSeperationDETAILDto
        Public Property HeaderCode As String
        Public Property SortOrder As Integer
        Public Property Component As String
        Public Property Type As String
        Public Property BagNo As String
        Public Property FinalBagNo As String
        ''' <summary>
        ''' The number a line was stored under: inserts write it to bag_no, and updates and deletes
        ''' find the line by it, while FinalBagNo goes to final_bag_no.
        ''' </summary>
        Public Property FinalBagNo_org As String
        Public Property BloodVolume As Double
        Public Property BloodPer As Double
        ''' <summary>
        ''' Left at the default Date, it is stored as NULL.
        ''' </summary>
        Public Property ExpiryDate As Date
        Public Property ExpiryPeriodDays As Integer
        Public Property Remarks As String
        Public Property Rack As String
        Public Property SegmentNo As String
        Public Property LotNo As String
        Public Property BloodGroup As String
        Public Property OSOBScreening As String
        ''' <summary>
        ''' Each mode counts only when it is "1"; the save checks delete first, then save, then
        ''' edit.
        ''' </summary>
        Public Property editmode As String
        Public Property savemode As String
        Public Property deletemode As String
        Public Property BleededDate As Date
    End Class

End Namespace
