''' <summary>
''' Reports a request's progress as a status text with a step position, for example step 3 of 10.
''' Its values are set only in the constructor, and Clone returns this same instance rather than a
''' copy, because nothing shown here changes it afterwards.
''' </summary>
Public Class c32cs_progress_data : Implements ICloneable

    Private mCurrent_step As Long
    Private mTotal_steps As Long
    Private mStatus_txt As String

    Public Sub New(ByVal Status As String, ByVal Current_step As Long, ByVal Total_steps As Long)

        mCurrent_step = Current_step
        mTotal_steps = Total_steps
        mStatus_txt = Status

    End Sub

    Public ReadOnly Property Current_step() As Long
        Get
            Return mCurrent_step
        End Get
    End Property

    Public ReadOnly Property Total_number_of_steps() As Long
        Get
            Return mTotal_steps
        End Get
    End Property

    Public ReadOnly Property Status_text() As String
        Get
            Return mStatus_txt
        End Get
    End Property

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me
    End Function


End Class
