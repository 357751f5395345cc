Partial Public Class MainWindow
    Inherits System.Windows.Window

    Partial Friend NotInheritable Class am
        Public rc As Integer
        Public rd As ak

        ''' <summary>
        ''' Each Func field holds the delegate for one check. It is built on the first Invoke call
        ''' and reused afterwards, so it stays Nothing until then.
        ''' </summary>
        Public rg As Func(Of Boolean)
        Public ri As Func(Of Boolean)
        Public rk As Func(Of Boolean)
        Public rn As Func(Of Boolean)
        Public rp As Func(Of Boolean)
        Public rr As Func(Of Boolean)
        Public rt As Func(Of Boolean)

        Friend Sub InvokeOutChannelsProgress()
            Dim s As Func(Of Boolean)
            If rg IsNot Nothing Then
                s = rg
            Else
                rg = New Func(Of Boolean)(AddressOf OutChannelsProgress)
                s = rg
            End If
            s.Invoke()
        End Sub

        Friend Function OutChannelsProgress() As Boolean
            ' The expected value climbs from ra at rc = 0 to ra + 17 at rc = Length - 1, in equal
            ' steps of 17 / (Length - 1). With 5 out channels each step is 4.25, so rc = 2 expects
            ' ra + 8.5. The / operator gives a Double, so steps are not rounded.
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).outChannels.Length - 1) * rc
        End Function

        Friend Sub InvokeInChannelsProgress()
            Dim s As Func(Of Boolean)
            If ri IsNot Nothing Then
                s = ri
            Else
                ri = New Func(Of Boolean)(AddressOf InChannelsProgress)
                s = ri
            End If
            s.Invoke()
        End Sub

        Friend Function InChannelsProgress() As Boolean
            ' This uses the same 17-point span as the out-channel check, spread over the in
            ' channels.
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).inChannels.Length - 1) * rc
        End Function

        Friend Sub InvokeGroupsProgress()
            Dim s As Func(Of Boolean)
            If rk IsNot Nothing Then
                s = rk
            Else
                rk = New Func(Of Boolean)(AddressOf GroupsProgress)
                s = rk
            End If
            s.Invoke()
        End Sub

        Friend Function GroupsProgress() As Boolean
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).Groups.Length - 1) * rc
        End Function

        Friend Sub InvokeRgbChannelsProgress()
            Dim s As Func(Of Boolean)
            If rn IsNot Nothing Then
                s = rn
            Else
                rn = New Func(Of Boolean)(AddressOf RgbChannelsProgress)
                s = rn
            End If
            s.Invoke()
        End Sub

        Friend Function RgbChannelsProgress() As Boolean
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).rgbChannels.Length - 1) * rc
        End Function

        Friend Sub InvokeRgbwChannelsProgress()
            Dim s As Func(Of Boolean)
            If rp IsNot Nothing Then
                s = rp
            Else
                rp = New Func(Of Boolean)(AddressOf RgbwChannelsProgress)
                s = rp
            End If
            s.Invoke()
        End Sub

        Friend Function RgbwChannelsProgress() As Boolean
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).rgbwChannels.Length - 1) * rc
        End Function

        Friend Sub InvokeAudiosProgress()
            Dim s As Func(Of Boolean)
            If rr IsNot Nothing Then
                s = rr
            Else
                rr = New Func(Of Boolean)(AddressOf AudiosProgress)
                s = rr
            End If
            s.Invoke()
        End Sub

        Friend Function AudiosProgress() As Boolean
            ' Audio and video checks use the same span and step rule over their own arrays.
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).audios.Length - 1) * rc
        End Function

        Friend Sub InvokeVideosProgress()
            Dim s As Func(Of Boolean)
            If rt IsNot Nothing Then
                s = rt
            Else
                rt = New Func(Of Boolean)(AddressOf VideosProgress)
                s = rt
            End If
            s.Invoke()
        End Sub

        Friend Function VideosProgress() As Boolean
            Return rd.pq.ProgressBarValue = rd.ps.ra + 17 / (rd.ps.rb.prog(rd.pr).videos.Length - 1) * rc
        End Function

    End Class

End Class
