Namespace Cylaza.Sysatro.CAS.Core

    ''' <summary>
    ''' Holds one central line entry: the patient, admission, caller and code fields that a save
    ''' shares across rows, plus each row's serial number and dates.
    ''' </summary>
    Public Class CentralLinePatientsDto
        Public Property PtNo As String
        Public Property IpNo As String
        Public Property MhCode As String
        Public Property UsCode As String
        Public Property DoCode As String
        Public Property CallFrom As String
        Public Property SerialNo As Integer
        Public Property InsertDate As DateTime
        ''' <summary>
        ''' Left at DateTime.MinValue, this means there is no removal date;
        ''' SaveCentralLinePatientDetails stores that as NULL.
        ''' </summary>
        Public Property RemoveDate As DateTime
    End Class

End Namespace
