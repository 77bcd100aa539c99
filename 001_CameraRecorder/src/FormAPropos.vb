Imports System.Drawing.Imaging
Imports Syvivex.Fonctions.Image

''' <summary>
''' Shows the about box in one of two modes, chosen in Initialisation. Before the main form exists
''' it acts as a splash: it fades in, holds, opens the main form, then fades out and closes. Once
''' the main form exists it is a plain dialog with the dongle information and OK buttons.
''' </summary>
Public Class FormAPropos
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keeps the process started by the dongle information button, so that another click can check
    ''' whether that copy is still running before starting a new one.
    ''' </summary>
    Private _ProcessDinkeyChange As System.Diagnostics.Process
    ''' <summary>
    ''' Set only when the main form has been shown. It switches Timer_Tick from the fade-in and hold
    ''' phases to the fade-out phase.
    ''' </summary>
    Private _FermetureEnCours As Boolean
    ''' <summary>
    ''' Set on the first tick after full opacity is reached. It marks the hold phase, so the next
    ''' tick opens the main form instead of starting another hold.
    ''' </summary>
    Private _AffichageEnCours As Boolean

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        ' Runs after InitializeComponent, so the designer controls already exist when the shared
        ' module receives the form.
        ModuleCommun.AppliquerModele(Me)

        ' Initialisation comes first because it loads the images and chooses between splash and
        ' dialog mode. AfficherTexteCulture then only fills the localized texts.
        Me.Initialisation()
        Me.AfficherTexteCulture()
    End Sub

    Private Sub Initialisation()
        Me._FermetureEnCours = False
        Me._AffichageEnCours = False
        ' Scales the logo resource to the current size of pbLogo, so the size of the box decides
        ' the size of the drawn image.
        Me.pbLogo.Image = Syvivex.Fonctions.Image.Redimensionner(My.Resources.TorneTiaAPropos, Me.pbLogo.Size, True, Drawing.Drawing2D.InterpolationMode.Default)
        Me.lblAdresse.Text = "Partner Timing" & vbCrLf & "Branch of Example Holding SA" & vbCrLf & "1 EXAMPLE STREET" & vbCrLf & "0000 EXAMPLE CITY"
        Me.lblTel.Text = "TEL +00 (0) 00 000 0000"
        Me.lnkSiteWeb.Text = "www.partner-timing.example"
        Me.lnkEmail.Text = "info@partner-timing.example"
        ' This image is decoded at runtime from the embedded Base64 text and converted to a
        ' bitmap, rather than read from the project resources.
        Me.pbSyvivex.Image = Syvivex.Fonctions.Image.ConvertirBitmap(Global.System.Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAASwAAAAgCAYAAACoyEW6AAAABGdBTUEAALGPC/xhBQAAABl0RVh0U29mdHdhcmUAQWRvYmUgSW1hZ2VSZWFkeXHJZTwAABNbSURBVHhe7Z0F2C1FGYBHUVRURLEVFQsDsUXFDkQMBExUbFBsbMXABAuxsFspBbEDsbs7QAVsL2IXosf3nf/MvRvfnt1z7v/fYufh5czuzsbdnf3mq9k/TSaTkZGRkY2Cpf+lkY2Tp0JUrgvNtneEdCF4IjwXnjXFuge6FFDeCdX99oWo3Aaq7UZG1gGjwNqY6RJY20Cz7fGQDq2saHJcSi/k57eN1feHqNwcqu1GRtYBaymwzgc7wt7AyD15ObwbPgYfqvAR+AC8GZ4PD4XbwtYQHXdeLgMPbrAPnBui9psID4JcdoCHwZFwTEp7ez8uDEiVyV6wHzwlpY/+PqVXsOPrK7wJDoGX/ps2TwIOOrkL3BDOm9I+F+OYn4IvA8dItwbKKLDWIfeCat/mWU9Qo8O2mzYLCKzrwwHwcfgDsHJh/gK8DJPHweUgOt8Q3gdUavwUzglR+00Etabt90hpKxb2hoPhBJgofLy31tcGnu8qjvM+6gfCbrAlbLZ7lovhNY0sM9cDKi2wyfk5qzFQYKlJPRa+Aazo5I/wA/g8qFl9dIp1RujJzyDaT/4Hb4ErQnQNXVwS3JeFGmpwUftNBTvyc1P616qU/sKK1r8/4s/wSzglpdPOTOl01/1iuu5P8F9o7tPgD/BT9p/sD5eH6NpGlo93AZUajFR521mPHoGlSfVksEOzooUa1ntB80vz46IQHadwdrgWPAC86axs8Xe4P0T7RxwIVGr8BKK2Gzubg+b0F4EVIT4Ttx8Lz4R7wC3haqBwP09Kp6B5bs3gsR3t/+EzZt3k4nAV0BS8MzwS3giHp/S/v/HbPI84UGjq7wnR9Y6sHReBaBC5PUTtN31mCKzbwY+AhRbfh0fAxSDadyie4+fAQov7QbRPFQXg74GFGo+GqP3GzEPgJGChxX/grSkdjWm8069TevqFUvpMdIwpV4V0C0AwcZvDNqJTf6ddUroKmtlhathodJ194uswCq7lhQfQus9qxFHbswYdAsuRmUqLv4IOv2ifReHlyv4mFlpcHaJ9CmoPVGr8C84PUXsF3BYNzgFR25Wget6zTdf14T34BLDQ4mTQUX5ZoO2LIL0HjraS0pvA9U22hlLuDq5DUUpY76vbPB1y+Rzsm9IT+MnbvId3ADVrVrQ4DraD0n5dogbqvVVjjLavBOV5LneAx/6hcGKhhhZP1H4eNoNy3eearlvX6F8u1zDc1xwIrENcG6APaqV8FlcCKjU0N54CUftCZBodCmW7KrVC7RWgc19tTIGmU1rhq99Gc/fD8Dy4JlSP38clQL/bO+BtoL/haVC2KzgfCEiOyQ/B8xXULBEGEzSd2jGrGB1Se2KhhmYCEsUX9BTaHQbIrXRTyCWrUEtlP3BbFS5rdbkB7LVUzYXblds0y8vhH5Cva8op3q/XQdNk9B7PY9Y3QYrme+k9FYWjpmq1jb5OXRE+WwW62qc+OoMN+lJ1C6BmTl4FdwUFbXX/edGk9nwvA4M83wJ9srowzgD7kwPvN+EosD/tCltBdLw+dgMqrftq9DdqH6Eg0AVjUOuVYPTe61YQ8jDzdZd75bv0dngO0JGWTeibCbAzPAPMErDPa6GtAs/v/fvNdJ3Pi86cLaR40GsIrEgFFSOCQzWCRbkx3BF0JvPCZX+L2lfUVq4DVGqcDpcCfTbvn66bF2/Y0M4d+c80i3zYPvjTpuu68AVTWEfHfgxQaXLqV1M6FonDe5qzDHJBcK10uQZcGrAi096gRWnZbXsE3A9S+k1wrTmFhTZz4egfRTjtf76sj4KvTdfNw49BwRWdswuF1MHwbWDFQtgn7VP6B6NzdHECUKnh4Bi1beK79GqYFeTqQ6H2bJhHQBZ8Vg46x4B9nJUL8Um4E6w5dkVgKSTymgaOXGt22HBQWlOp4U3+QmXZEc929wY1GTUCRxx/XXa0/CdUjyFqmdE5qyjUfg0srMYoqhrdryrrHHmNkqqJOMrZ6dS2ToSuzqBTlUqTY3hxtmDwyOrO3QB1Ou0OaB95mQ6WdgTVpJ3gZjC0oD2nXZaqg4pZ8+ZnfRYQzq+0gxo9bF63+Xk0GYxChUoNta3HN9YZiX4xeF59oeYl+VwN9+u2+BJU2xe4J/zMZltQK2ahhc9NTUQfrs+J+5zNdoWEprLulMiEV5swshqdr4nHo9LCwTxqXzDlyL7GQovvgP8mtUTvl/mTDDY5WGbe3QuBwbC1n5qQuXzR+SJ8fmYKsFBDLfw94HP0vt0EPL/3T0XF83uNzf3EbUvHrwiso10K8EGUNhsKqpmRoCm8E7wR0b5NIn/d76BPy9oDqNTw4Za66q0POgpMeGxTRZrr5QIQReU+mBLvQ0qM1FlgYSolkzqvDZZTAUGbzgFXBtWvh4AFbTQnl15hWucceT+e7epCR1o6AYWOn6fqoP0ltNWExpiLapbHuCw8FJ4MaESWwyFrJL6YzWv3RXL7EBREVEIcIHT+K1CifZs4QlOpcQREbQsmQWsusVDDY2mm6SeL9muiIIiCJJpnUfsqakdUaihMoraFLutIYT/L7dBEgRMFsuqaTszrgUoN+4ODlhZTtE8ThTqVFkbHt6FKPU3o4JMzpxuqMHrm7RsazdG24Ag/ZASt8hKgUkN7us8E1han0kJ73LSAaJ8hRNejIERoKI/CotMJ9X91OReYVapgsZwMzrFhJE2YW4kRPNEx0lfAojZmWNHiPs7PUdtSqKENpovAMwATL2t1vFDpJ9P6tKDILl3/E6bXXEX/Z9k+CwUelZBFzEt9k1RqqB1FbUU/C5Ua+guHRKwjLgjcy9YxEfp5e8SWEAnMWVqOmjuVGrojFk1/UPPRX8bCajTtuoJZYnoLlRoKbAa5vH0eotwzrZL9qeYGjirNBuJo1jzY+kZBEpkevtTmEkX7dHFeiGxsta6ofaFLZVfQLWLzF/R9VbW0wn5Lcuae0CpqQ+7sXJlSjoJ3LFXTS+G4pWrSnDwQzgnfBHMaFDqYmunhoHZmm4PB8lrwWJYHwrGA2ZUwKWqeewq3Pn0EctQp8kEN6bjmfVFpYd5e1H4WCoUohwnTOW9vsi9QqWFAxmlOUfuhqF1QqTFLyzL/jUoNhV6Xxq+5RKWGjv+hftguotkjXdn1ulao1NB3Z9Arat+H91yTW7mkVqubxaDLthw6N3CuGZUWvCH8bFho71JpschUBW8KlRqqsH2CL1LZfUkXfUAFzW8qNRCoWn+6mMKyMzQlGS94Nt8salYKKAVMmcms/0lzkU6dtgInJTKyJzSCdB8oxeN44j3BuYqPgRJ21FQMipbiGVHAA4HITzdqI5FmscZ/MR9GB6nU0KSMXmSFm9ubaGHoI1OjV3OcB/dR+Jjm0TzuQdC8hoLBASo1DOBEbQ0uUWmhr8h3N7quPhSmRumiQIO+ruY13Ajc1mR3aLZde6YCSydlXmpgWL290/rFiCWVGk6ujtr2EeV/OcpHbQvmjUQ+pq6Rex6MMFKp8kMEVnoLvBXMsSo+q4uCptzlYDtQ81mpcldQaFkUajr49YWV4oRovwTxAkA7/WTkvDXMz+ZOoqiozydq24fCL3pGXQGASLitJCoI0XV0CSAj31H7TwOVdUbkC4s0MVMkmu2Wh6nAihzIYmZze6flYxcwc1r7VKfmB8FwbpegNPeGSgsjHlH7WXRE4rI/L2pf0PlHpUafQ3QoQYTsxBPZoEPcTE6/XbUtXAL+A+YXWPYB62pOpeiQV2sqRUe7viiLZuCDQe3KouNcc/B807rFZZ3tmLirS9m/WrQF6T9ZWB2A/Nw/pZOiSfE6hWnSiblAVGr4ZYKobR+Rj9N8n8gHo8YVzbZQw2CQyKH5tUFtp4rruoIGkWaqQIjamgNoPiELNQz26KdrXse8VK/ZaV4eUxdK9Rq6tGIjkdV2y8dUYHlincV5TQWjBSv1iZYbQBTpc11XzkrkXDQRLmrbhw+WSg1DwlHbKgpXKjUME0dt5wVNpXXsk1P6GtvuBLViWrspBaYwWBQw+pgwQ3Lx43ymO6h5mcJ+LdAPZeHfmdta1NLUkPwinxmoCjYd718HE1DRjHJbj/8uKP6t14BC1NQJj0FRbp4GoQ8rMicK0eBhcq3abNR+FuZxRRnipkBE7U2ujF66IVGx5WQboNLCJM6ovSkcVFp05fWtBA7uVFrMExVuEj3zNWb8VGCJc9XymgZqPnaC0m450IkaZXCbx9SVLOo/xJwmFmrcF6L2s+h62NrjUfuCoWoqNZYzT81Uh+hl33lJocrFdHauMxf9VO5o9M5iHtbnwQxPnfGmIGhCmnPwYdCXpc9rFahJmQWKNpS1NoWOaQ76tRhhsxmqxvZ9MEKoL+u7oHAz3WFXMII4TW14ND9eygRB2rp+/YJdz1X8ogeVGpppUds+1M6p1DAC3hVW92VwihMLNfpmWfTh++QxnOlglFGfkv0uaivRfTOIE7UV02Wid2htBa2BNs1zr9936z7QNcNFTZFKC5WRqH0fJumqOBk0UBH5Cph0u0b+VASWqALntQ3c+VZQbbsIvvBdGei8VDO1uUigGrp1hIzaz0L1lkoNJ+9GbatEuWqaH1HbRfEjiFRq8OD+y7acJsULmZNFLfqT6GDpenlpyddkVO8yeSml3aagyuc0Bssj4GlL1axBvRE0J83d0gRU2Jm2YFG4HbRUzWbfS5aq2bOuOamgQ4ApB82cyOHw6FM/9iu3R3Q5vGe93LOIsuANk0dtCzrBqdTQQW9OXNR+FppNUT6SdOVDmdtlVI2FGrofovYFXShUaviSR2370MSM3k2j1l1uEq+7miRdmBVU6CKaNSK6Sda0awgsmeWAdC6S9unQya2YEVmlNfpgLg4rW6ihDMlz+R5QqbFIBMkIYDQy9X1pwBG6maum+TpLc1iErqRYzK8cwOM6shAxyldmMRuxU1iZX6WG1Cxnm/52FQVVaaPmNaTo29IsNcWBcqoR0lMb1ywKsC7tRqK5q85WiNr24chOpUVfSoWabRSAcaB2Cli0TxPTWdRMopQbM79nfSFULYZKDa2JruTigsJe3xwLNQxC9fliCx7D/DPnFLKihhn7fZ+MMj+MSouhfizlg3KFhRoKwrbFEwgscYqBk4VZCLET+oC9MQo48zAMvarSWXf6iZ0ukr4FnZrmvijUomuoEplisshXSk1ApFJjSDQqGgEcSaO2a4vBCCpNDuaent/PKvg1Bkwy3U25GCXUEb/CxXxUrUatw82cv8i93BxtdcfPpXR69KLKrOhpV86WeTdR+z6iL0gYxInaNlGoRn5NUfMwsofZnAWBwR+FoH45NWwd41E+n/1/SGZ7FFU1dSZq22QHiAZzc9C0JPzktcLS65Zrg8/Erwb7jne5ZpzOFp0vwi9IUGmhDDBzXetM35r3Tc3Z5+s8RU2/aD814jifsUNgFXQCa0N2fbNqHryBzhXSVp/HvNTHEH3pdIiDvInhYSotusLMBUcZKi00gaL2y4FfO6DS5M+YAeZ20scTg2uiTyb6QUbTrFoM+pVtWn9adc7s0X9eitZiaaN7SrPTwF+zGFTESlp9fXSJhHxIv9TPUbm+Gn1fbIgGATOshwxiTYwUU2kxz7QU8UWdNT2oD7VwBYG+qyFBA/OVqLQYqiGJydQKxkhwDcU0ELPV6ybYcNRudZk0M+SHYnKsCsDs+ZI9AquKmaaabkZbDHP6UFV1TUtQQ9Gf5MRQw9NKTnNE/OyKn1tRos/zAKr4eQ79W4ZXjwQ/3eFI6kgRtZ+F03ZUPz2Gx/I4To42wzxqX3CEqu7niLqInT4vXm/kEHad/o2G/04fe3aUK3ko+tSr2wv+VZ1SUBJa20tye871MqWCgnVUb6cW3vXlUyN8Zig392miVm5ipfdUHIQWyWoXndo+o3Isn5HaftR2CD5z77F9WE3Bvl0+JWM6gb9G0e3rBqY8l8J73n7uObRUynWrzSnIo7ZDUAvUNLWv6obRTPd6C163jm19tp7XfqyQmmW2z4OOeP3NWln2D10+5b6Ve6d/UF+jAlJz1EBBM2UiZg6B1cciDsqRfhTYfvOJhRYODuY3+aUN2m6mamQkj07gd66wcNrHg+rXaAwONrcjb3Ie6O31h2FS+dd4juAn++tMMvYFpmGI6vxydf4NDf2L+uo0V9S6h71k6xcd416r11yuu2+AXk7U/jxvuW/+Lp4qtYwCa2Rl0QHZFWHVp4h2cdCqlB72pZS+19Mhs58cTVmpdMB0XQim2fFoeY/CzDlJTTqaxV/QQbvoZNuRkWFMBZaz5FXRGJ1zZGRk3WNC6pDcH52sRkejT5eIvggzzfVn+DciVfmdkmI0R9Vbk2G7lG6EcLuLkSGfvfMwne2gL09zRHVeR3CUsV5F08/vfA35BNEbQDNNM3xkJEL3gC6a7ujoVGD5UTvzLeyAI+sHhYcBifZD6sbghXP0FC5RlGol0JdjpzJBU3M1uq4I+xeVkZGZ+C50pwqNJuEmgxFQpwg5095ETcP5am12ABrMjZqaPjKP8xow4DJEk+pCM9W5fEbORkYi1Kz81e8V9SH+s29GG0Y2BfwYnPMy/Ryt/iWjWObllD/Z9SzQBBTNQaM7moams5iy4RzT6LgjI+sHBdbIyMjIhs8k/R9wfEIg7N24WAAAAABJRU5ErkJggg=="))

        ModuleDris.Verifier(True)

        ' The licence label shows whatever name the shared module reads at this point. It is read
        ' once, when the form is built.
        Me.lblLicence.Text = ModuleCommun.LireNomDongle()

        ' m_FormMain is the backing field behind My.Forms.FormMain. Reading the field directly
        ' does not create the main form, so Nothing here means the main form has not been created
        ' yet, and the form acts as a splash.
        If My.Forms.m_FormMain Is Nothing Then
            Me.TopMost = True
            ' The form starts fully transparent. With 50 ms ticks and steps of 0.05, the fade-in
            ' takes about 20 ticks, roughly one second.
            Me.Opacity = 0
            Me.Timer.Interval = 50
            Me.Timer.Start()
        Else
            ' In dialog mode the form is not kept on top. The two buttons are made visible only in
            ' this branch.
            Me.TopMost = False
            Me.btInformationDongle.Visible = True
            Me.btOK.Visible = True
        End If

    End Sub

    Private Sub AfficherTexteCulture()
        Me.lblTitreLogiciel.Text = My.Application.Info.AssemblyName & " (v" & My.Application.Info.Version.ToString(3) & ") -  " & My.Application.Info.Copyright
        Me.lblLicenceAccordee.Text = My.Resources.lang.LicenceAccordee & " :"

        Me.btInformationDongle.Text = My.Resources.lang.InformationsDongle
        Me.btOK.Text = My.Resources.lang.OK
    End Sub


    Private Sub btInformationDongle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btInformationDongle.Click
        ' A new process is created only if none was started yet or the previous one has exited.
        ' While a started copy is still running, a click does nothing.
        If Me._ProcessDinkeyChange Is Nothing OrElse _ProcessDinkeyChange.HasExited Then
            Me._ProcessDinkeyChange = New System.Diagnostics.Process()
            ' The executable is looked up in the application's own folder, not the current working
            ' directory.
            Me._ProcessDinkeyChange.StartInfo.FileName = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "DinkeyChange.exe")
            Me._ProcessDinkeyChange.EnableRaisingEvents = True

            Me._ProcessDinkeyChange.Start()
        End If
    End Sub

    ''' <summary>
    ''' The timer drives a small state machine. The phases run in this order: fade in, hold, show
    ''' the main form, wait for its Shown event, fade out, close.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        If Not _FermetureEnCours Then
            ' Each tick adds 0.05. Form.Opacity keeps its value within 0 to 1, so the comparison
            ' with 1.0 ends the fade-in once the property reaches full opacity.
            If Me.Opacity < 1.0 Then
                Me.Opacity += 0.05
            Else
                ' The first tick at full opacity only stretches the interval to 3000 ms. This
                ' gives a hold of about three seconds before the next tick.
                If Not Me._AffichageEnCours Then
                    Me._AffichageEnCours = True
                    Me.Timer.Interval = 3000
                Else
                    ' The timer is stopped while the main form opens. It restarts only from
                    ' FormMain_Shown, so the fade-out cannot begin before the main form is on
                    ' screen.
                    Me.Timer.Stop()
                    ' The handler is attached before Show, so the Shown event raised on the first
                    ' display is not missed.
                    AddHandler My.Forms.FormMain.Shown, AddressOf Me.FormMain_Shown
                    ' Reading My.Forms.FormMain creates its default instance if needed. After
                    ' this, m_FormMain is no longer Nothing.
                    My.Forms.FormMain.Show()
                End If
            End If
        Else
            ' The fade-out mirrors the fade-in: about 20 steps of 0.05 at 50 ms each.
            If Me.Opacity > 0.0 Then
                Me.Opacity -= 0.05
            Else
                Me.Timer.Stop()
                ' The handler is detached before closing, so the main form does not keep a
                ' reference to this closed form or call it on a later Shown event.
                RemoveHandler My.Forms.FormMain.Shown, AddressOf Me.FormMain_Shown
                Me.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called when the main form has been shown. It switches to the fade-out phase and restarts the
    ''' stopped timer. The interval must be reset from the 3000 ms hold back to 50 ms so the fade
    ''' runs at the same pace as the fade-in.
    ''' </summary>
    Public Sub FormMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me._FermetureEnCours = True

        Me.Timer.Interval = 50
        Me.Timer.Start()
    End Sub

End Class
