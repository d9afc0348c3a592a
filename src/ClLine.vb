Imports System.Math
Imports System.Runtime.InteropServices

Namespace SyroTec
''' <summary>
''' A vertical line keeps its X value in y with an infinite m and b = 0; other lines use y = 0 with
''' slope m and intercept b.
''' </summary>
Friend Class ClLine
    'Linienklasse, um Berechnungen an Linien durchzuführen
    'Linien werden nicht durch Punkte, sondern  durch die Parameter einer Geradengleichung: y=m*x+b beschrieben

    'Attribute
    Private y, m, b As Double

    'Konstruktoren
    Sub New()
        'Variablen initialisieren
        Me.y = 0
        Me.m = 0
        Me.b = 0
    End Sub

    Sub New(ByVal y As Double, ByVal m As Double, ByVal b As Double)
        'Klassenvariablen auf Übergabeparameter setzen
        Me.y = y
        Me.m = m
        Me.b = b
    End Sub

    'Konstruktor, der für zwei gegebene Punkte P1 und P2 die Parameter der
    'entsprechenden Geradengleichung ermittelt
    Sub New(ByVal p1 As ClGearPoint, ByVal p2 As ClGearPoint)
        If p1.distance(p2) <> 0 Then
            'Wenn  P1 und P2 denselben X-Wert haben, ist y=x, wobei x der X-Wert der Punkte ist
            If (p2.xCoord - p1.xCoord) = 0 Then
                y = p1.xCoord
                m = Double.PositiveInfinity
            Else
                'X-, Y- Werte der beiden Punkte in Hilfsvariablen speichern
                Dim x1, y1, x2, y2 As Double
                x1 = p1.xCoord
                y1 = p1.yCoord
                x2 = p2.xCoord
                y2 = p2.yCoord

                'Parameter der Geradengleichung berechnen
                Me.m = (y2 - y1) / (x2 - x1)
                ' Example: P1(1,2) and P2(3,6) give m = 4 / 2 = 2 and b = 6 - 2 * 3 = 0.
                Me.b = y2 - (m * x2)
            End If
        End If
    End Sub

    'get- und set- Funktionen
    Property yVal() As Double
        Get
            Return y
        End Get
        Set(ByVal Value As Double)
            y = Value
        End Set
    End Property

    Property mVal() As Double
        Get
            Return m
        End Get
        Set(ByVal Value As Double)
            m = Value
        End Set
    End Property

    Property bVal() As Double
        Get
            Return b
        End Get
        Set(ByVal Value As Double)
            b = Value
        End Set
    End Property

    'Berechnet den Schnittpunkt der Linie mit der als Übergabeparameter übergebenen Linie
    'Hinweis: Bei Parallelität der beiden Linien wird Nothing zurückgegeben
    Public Function intersection(ByVal line As ClLine) As ClGearPoint
        ' Returns Nothing whenever parallelTo holds, coincident lines included.
        If Not parallelTo(line) Then
            'X- und Y-Wert des Schnittpunktes
            Dim x, y As Double

            'Parallelität  einer oder beider Linien ist möglich
            'Parallelität zu X- Achse
            If (parallelToX() Or parallelToY()) And (line.parallelToX() Or line.parallelToY()) Then
                'Beide Linien sind parallel zu einer Achse
                If parallelToX() Then
                    'Linie ist parallel zur X-Achse
                    x = line.yVal
                    ' The lines are not parallel, so the other line is vertical and its X value
                    ' sits in its y field.
                    y = b
                Else
                    'Linie ist parallel zur Y-Achse
                    x = Me.y
                    y = line.bVal
                End If
            ElseIf parallelToX() Or line.parallelToX() Then
                'Eine der Linien ist parallel zu einer Achse. Die Anleitung der Formel zur Berechnung des
                'Schnittpunktes ist hier: http://de.wikipedia.org/wiki/Schnittpunkt_(Vektorrechnung)#Geradenschnitt

                If parallelToX() Then
                    y = Me.b
                    ' This line is y = b; x follows from b = m2 * x + b2 of the other line.
                    x = (y - line.bVal) / line.mVal
                Else
                    y = line.bVal
                    x = (y - Me.b) / Me.m
                End If
            ElseIf parallelToY() Or line.parallelToY() Then
                'Eine beziehungsweise eine der Linien ist parallel zu einer Achse

                If parallelToY() Then
                    ' Vertical line: x comes from the y field and is inserted into the other
                    ' equation.
                    x = Me.y
                    y = x * line.mVal + line.bVal
                Else
                    x = line.yVal
                    y = x * Me.m + Me.b
                End If
            Else
                'Keine der Linien ist parallel zu einer Achse. Der Schnittpunkt wird
                'anhand der beiden Geradengleichungen berechnet

                Dim nenner As Double

                nenner = (Me.m - line.mVal)

                ' Example: y = 2x + 1 and y = -x + 4 give nenner = 3, x = (1 - 4) * -1 / 3 = 1, y
                ' = 3.
                x = (Me.b - line.bVal) * -1 / nenner
                'Schnittpunkt in eine der Geradengleichungen einsetzen um y zu erhalten
                y = x * Me.m + Me.b
            End If

            intersection = New ClGearPoint(x, y)
        Else
            'Die Linien sind parallel - kein Schnittpunkt
            intersection = Nothing
        End If
    End Function

    'Prüft, ob die übergebene Linie mit der Instanz identisch ist
    Public Function equalTo(ByVal line As ClLine) As Boolean
        'Annahme: Linien sind nicht identisch
        equalTo = False
        ' Exact Double comparison; lines built from different points may differ in the last bits.
        If line.yVal = Me.y And line.mVal = Me.m And line.bVal = Me.b Then
            equalTo = True
        End If
    End Function

    'Berechnet, ob die Instanz parallel zu der als Übergabeparameter übergebenen Linie verläuft
    Public Function parallelTo(ByVal line As ClLine) As Boolean
        'Annahme: Linien sind nicht parallel
        parallelTo = False

        ' b is not compared, so parallel and coincident lines both return True.
        If line.mVal = Me.m Then
            parallelTo = True
        End If
    End Function

    'Berechnet, ob die Instanz parallel zur X-Achse verläuft
    Public Function parallelToX() As Boolean
        'Annahme: Linie ist nicht parallel zur X-Achse
        parallelToX = False

        'Linie verläuft parallel zur X-Achse, wenn y=0 und m=0
        If Me.y = 0 And Me.m = 0 Then
            parallelToX = True
        End If
    End Function

    'Berechnet, ob die Instanz parallel zur Y-Achse
    Public Function parallelToY() As Boolean
        'Annahme: Linie ist nicht parallel zur Y-Achse
        parallelToY = False

        'Linie verläuft parallel zur Y-Achse, wenn m unendlich ist
        If Double.IsInfinity(Me.m) Then
            parallelToY = True
        End If
    End Function
End Class
End Namespace
