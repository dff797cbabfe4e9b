' Base for job processors that carry watermark settings: a collection of watermarkers and one
' selected watermarker. Both setters return early when the value is unchanged, so
' OnPropertyChanged fires only on a real change.
Imports Zalnomex.Common.Models
Imports System.Collections.ObjectModel

Namespace Models
Public MustInherit Class JobProcessorWatermarkBase
    Inherits JobProcessorBase

    Public Property Watermarks As ObservableCollection(Of WatermarkerBase)
        Get
            Return _Watermarks
        End Get
        Set(value As ObservableCollection(Of WatermarkerBase))
            If Equals(Watermarks, value) Then Return
            _Watermarks = value
            OnPropertyChanged()
        End Set
    End Property


    Private _Watermarks As ObservableCollection(Of WatermarkerBase)
    Public Property Watermark As WatermarkerBase
        Get
            Return _Watermark
        End Get
        Set(value As WatermarkerBase)
            If Equals(_Watermark, value) Then Return
            _Watermark = value
            OnPropertyChanged()
        End Set
    End Property

    Private _Watermark As WatermarkerBase


    Sub New(name As String, jobName As String)
        MyBase.New(name, jobName)

        ' Created here so callers can add watermarkers without a null check; going through the
        ' property also raises one change notification.
        Watermarks = New ObservableCollection(Of WatermarkerBase)
    End Sub

End Class
End Namespace
