Namespace Chronometre
''' <summary>
''' Holds one passage read from the timer: the channel, the transponder number with its time and
''' date, photocell time and date, four signal bytes, the time of reception and a flag that starts
''' true; two properties classify the zero transponder by Niveau.
''' </summary>
Public Class EventArgsPassage
  Inherits EventArgs

  Public Canal As Byte = 0
  Public Transpondeur As Integer = 0
  Public TempsTranspondeur As TimeSpan = TimeSpan.Zero
  Public TempsPhotocellule As TimeSpan = TimeSpan.Zero
  ''' <summary>
  ''' DateTime.MinValue, like TimeSpan.Zero on the two time fields, is the value an instance keeps
  ''' until a caller sets the field.
  ''' </summary>
  Public DateHeureTranspondeur As DateTime = DateTime.MinValue
  Public DateHeurePhotocellule As DateTime = DateTime.MinValue
  Public Niveau As Byte = 0
  Public Reception As Byte = 0
  Public Batterie As Byte = 0
  Public Bruit As Byte = 0
  ''' <summary>
  ''' The initializer runs in each constructor call, so this is the local time at which the instance
  ''' was created.
  ''' </summary>
  Public DateHeureReception As DateTime = DateTime.Now
  Public EnvoyerAcquittement As Boolean = True

  Public ReadOnly Property EstPhotocellule() As Boolean
    Get
      ' Only transponder 0 is tested: level 255 means photocell, level 0 means manual, and a
      ' non-zero transponder makes both false.
      Return (Transpondeur = 0) AndAlso (Niveau = 255)
    End Get
  End Property

  Public ReadOnly Property EstManuel() As Boolean
    Get
      Return (Transpondeur = 0) AndAlso (Niveau = 0)
    End Get
  End Property

End Class
End Namespace
