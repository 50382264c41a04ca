''' <summary>
''' Finds a pair of parameters over a fixed grid of 100 values from 0.02 to 2.0, then on a button
''' click reshapes the two per-point schedules they produce and plots one against a rate derived
''' from both. lx and cx give the starting schedules, bud totals their difference across the grid,
''' trs solves bud = 0 for tr by the secant method, and tls picks the tl with the best wel score
''' given that tr. Button1_Click seeds sample and rsample from these and repeats a
''' dynamic-programming search over ±t moves until the step size has shrunk.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Clamped at zero; e.g. th1=1, tl=0.1, tr=0.2 gives (0.9-0.2)/1.8 ≈ 0.389, and any tr above
    ''' (1-tl)*th1 gives 0.
    ''' </summary>
    Function lx(ByVal th1 As Single, ByVal tl As Single, ByVal tr As Single) As Single
        lx = ((1 - tl) * th1 - tr) / (2 * (1 - tl) * th1)
        If lx < 0 Then lx = 0
    End Function

    ''' <summary>
    ''' With th1=1, tl=0.1, tr=0.2 this is 0.9*0.389+0.2 = 0.55; wherever lx is clamped to 0 it
    ''' equals tr.
    ''' </summary>
    Function cx(ByVal th1 As Single, ByVal tl As Single, ByVal tr As Single) As Single
        cx = (1 - tl) * th1 * lx(th1, tl, tr) + tr
    End Function

    Function tls() As Single 'VARIABLE SWITCHING TRANSITIONAL RATE 

        Dim i As Integer
        Dim b, a, tl, bmax, bmax1 As Single
        Dim th1(100) As Single

        For i = 1 To 100
            th1(i) = 0.02 * i
        Next i

        bmax = -999
        ' Scans tl from 0.001 to 0.4 in 0.001 steps, solving tr for each, and keeps the tl with
        ' the largest wel; the strict comparison keeps the first of tied maxima.
        For i = 1 To 400
            tl = 0.001 * i
            b = trs(tl)
            a = wel(tl, b)
            If a > bmax Then bmax1 = tl
            If a > bmax Then bmax = a
        Next i
        tls = bmax1

    End Function

    ''' <summary>
    ''' Secant iteration for the tr root of bud(tl, tr) = 0, starting from 0 and 0.1; it stops when
    ''' a squared step falls below tol or after 101 passes and returns the latest estimate either
    ''' way.
    ''' </summary>
    Function trs(ByVal tl As Single) As Single

        Const tol As Double = 0.00001
        Dim hi, lo, xhi, xlo, dx As Single
        Dim num As Integer

        hi = 0.0
        lo = 0.1
        num = 0

        Do While (num <= 100)

            xhi = bud(tl, hi)
            xlo = bud(tl, lo)

            dx = lo - (xlo * (lo - hi) / (xlo - xhi))

            hi = lo
            lo = dx

            ' Setting num to 1000 ends the loop after the increment below.
            If (hi - lo) ^ 2 < tol Then num = 1000

            num = num + 1
        Loop

        trs = lo

    End Function

    Function wel(ByVal tl As Single, ByVal tr As Single) As Single

        Dim i As Integer
        Dim a, b As Single
        Dim c As Single
        Dim th1(100) As Single

        For i = 1 To 100
            th1(i) = 0.02 * i
        Next i

        c = 0
        For i = 1 To 100
            b = th1(i)
            a = lx(b, tl, tr)
            If (a < 0) Then a = 0

            ' Adds log(cx) + log(1 - lx) for every grid point; a cx of 0 sends the total to minus
            ' infinity.
            c = c + Math.Log(cx(b, tl, tr)) + Math.Log(1 - a)
        Next i

        wel = c
    End Function

    Function bud(ByVal tl As Single, ByVal tr As Single) As Single

        Dim i As Integer
        Dim b, c As Single
        Dim d, e As Single
        Dim th1(100) As Single

        For i = 1 To 100
            th1(i) = 0.02 * i
        Next i

        d = 0
        e = 0
        For i = 1 To 100
            b = th1(i)
            c = lx(b, tl, tr)
            d = d + th1(i) * c
            e = e + cx(b, tl, tr)
        Next i

        ' Sum of th1*lx minus sum of cx, the same totals that seed rsample and sample, so the tr
        ' from trs makes those totals equal.
        bud = d - e

    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


        Dim y, z, d, c As Single
        Dim th1(100) As Single
        Dim tsrate(99) As Single
        Dim tl, tr, di, dr As Single
        Dim k, m As Single
        Dim t, tsmax, bestl1, tlnew, tlcost, bests1 As Single
        Dim l, s, lcx As Single
        Dim i, ct, l1, s1 As Single
        Dim lst(100, 3, 3) As Single
        Dim lstnew(99, 3, 3) As Single
        Dim tbl(99, 3, 3, 20) As Single
        Dim tbr(99, 3, 3, 20) As Single
        Dim tbs(99, 3, 3, 20) As Single
        Dim temp1(99, 3, 3, 20) As Single
        Dim sample(100) As Single
        Dim rsample(100) As Single
        Dim balroute(100) As Single

        Dim bests(100) As Single
        Dim bestl(100) As Single
        Dim tot(100) As Single
        Dim bestpath(100) As Single
        Dim ctr As Single

        For i = 1 To 100
            th1(i) = 0.02 * i
        Next i

        ' Step size that every move adds to or subtracts from a point's values.
        t = 0.01
        tl = tls()
        tr = trs(tl)

        For i = 1 To 100
            rsample(i) = th1(i) * lx(th1(i), tl, tr)
            sample(i) = cx(th1(i), tl, tr)
        Next i

        ' Each round runs one full search and moves each point by -t, 0 or +t.
        For ct = 1 To 1000

            'NEW
            For i = 1 To 99
                For l = -1 To 1
                    For s = -1 To 1
                        di = sample(i) + (l * t)
                        dr = rsample(i) + s * t
                        d = dr / th1(i)
                        y = 0
                        If d < 0 Then y = 1
                        If d < 0 Then d = 0
                        If d > 0.99 Then y = 1
                        If d > 0.99 Then d = 0.99
                        If di < 0.01 Then y = 1
                        If di < 0.01 Then di = 0.01

                        ' Moves that leave d outside 0..0.99 or di below 0.01 are clamped so the
                        ' logs stay finite, then scored -999 so the search avoids them.
                        lst(i, l + 1, s + 1) = Math.Log(di) + Math.Log(1 - d)

                        If y = 1 Then lst(i, l + 1, s + 1) = -999

                    Next s
                Next l

                For l = -1 To 1
                    For s = -1 To 1
                        di = sample(i) + (l * t)
                        dr = rsample(i) + s * t
                        ' Scores point i's moved values against th1(i+1), for comparison with
                        ' point i+1's own score below.
                        d = dr / th1(i + 1)
                        y = 0
                        If d < 0 Then y = 1
                        If d < 0 Then d = 0
                        If d > 0.99 Then y = 1
                        If d > 0.99 Then d = 0.99
                        If di < 0.01 Then y = 1
                        If di < 0.01 Then di = 0.01

                        lstnew(i, l + 1, s + 1) = Math.Log(di) + Math.Log(1 - d)

                        If y = 1 Then lstnew(i, l + 1, s + 1) = -999

                    Next s
                Next l

                For l = -1 To 1
                    For s = -1 To 1
                        ' Last index is m + 10, mapping a running total of -10..10 onto 0..20; all
                        ' states start unreachable at -999.
                        For m = -10 To 10
                            temp1(i, l + 1, s + 1, m + 10) = -999
                        Next m

                    Next s
                Next l
            Next i

            'OLD
            i = 1
            For l = -1 To 1
                For s = -1 To 1
                    ' m is the running total of s - l; at point 1 it is this move alone, e.g.
                    ' l=-1, s=1 gives 2.
                    m = s - l
                    temp1(i, l + 1, s + 1, m + 10) = lst(i, l + 1, s + 1) 'THEN TURN OFF LATER FOR MEMORY OFF
                Next s
            Next l

            For ctr = 2 To 99
                For l = -1 To 1
                    For s = -1 To 1
                        For m = -10 To 10

                            d = lst(ctr, l + 1, s + 1)
                            di = sample(ctr) + (l * t)
                            dr = rsample(ctr) + s * t
                            ' Undoes this move to get the predecessor's total: m=3, l=1, s=0 gives
                            ' lcx=2.
                            lcx = m + l - s
                            y = 0
                            If lcx > 10 Then y = 1000
                            If lcx < -10 Then y = 1000
                            ' Out-of-range totals still need a valid index, so lcx becomes 0 and
                            ' the state is scored -999 after the search.
                            If y > 50 Then lcx = 0
                            tsmax = -999

                            For l1 = -1 To 1
                                For s1 = -1 To 1
                                    tlnew = d + temp1(ctr - 1, l1 + 1, s1 + 1, lcx + 10)
                                    tlcost = lstnew(ctr - 1, l1 + 1, s1 + 1)
                                    'TO CHECK FOR TOTALITY
                                    If tlcost > d Then
                                        ' A predecessor move is rejected when its values, scored
                                        ' at this point's grid value, beat this point's own score
                                        ' d.
                                        tlnew = -999

                                    End If

                                    If tlnew > tsmax Then bestl1 = l1
                                    If tlnew > tsmax Then bests1 = s1
                                    If tlnew > tsmax Then tsmax = tlnew

                                Next s1

                            Next l1

                            If y > 50 Then tsmax = -999

                            ' Back-pointers to the best predecessor move and its running total,
                            ' read during the trace back.
                            tbl(ctr, l + 1, s + 1, m + 10) = bestl1
                            tbr(ctr, l + 1, s + 1, m + 10) = bests1
                            tbs(ctr, l + 1, s + 1, m + 10) = lcx
                            temp1(ctr, l + 1, s + 1, m + 10) = tsmax

                        Next m
                    Next s
                Next l
            Next ctr

            ' lcx = l - s below forces the final total to 0, so the l moves and s moves sum
            ' equally and the gap between the rsample and sample totals set by trs is kept.
            ctr = 100
            tsmax = -999
            For l = -1 To 1
                For s = -1 To 1
                    di = sample(100) + (l * t) 'CHECK ON SIGN CHANGE t = +ve
                    dr = rsample(100) + s * t 'CHECK ON SIGN CHANGE AGAIN ALSO FOR  r = + ve
                    d = Math.Log(di) + Math.Log(1 - dr / th1(100))
                    lcx = l - s
                    For l1 = -1 To 1
                        For s1 = -1 To 1
                            tlnew = d + temp1(ctr - 1, l1 + 1, s1 + 1, lcx + 10)
                            tlcost = lstnew(ctr - 1, l1 + 1, s1 + 1)

                            If tlcost > d Then tlnew = -999
                            If y = 1 Then tlnew = -999

                            If tlnew > tsmax Then bestl(ctr) = l
                            If tlnew > tsmax Then bests(ctr) = s
                            If tlnew > tsmax Then bestl1 = l1
                            If tlnew > tsmax Then bests1 = s1
                            If tlnew > tsmax Then tsmax = tlnew

                        Next s1
                    Next l1

                Next s
            Next l

            balroute(100) = bestl(100)
            bestpath(100) = bests(100)
            balroute(99) = bestl1
            bestpath(99) = bests1
            ' Point 99's total is 0 minus point 100's s - l, e.g. l=1, s=0 gives 1.
            tot(99) = bestl(100) - bests(100)

            ctr = 1
            Do While ctr <= 98
                i = 99 - ctr

                ' Walks back from 98 to 1, indexing point i+1's back-pointers by its chosen move
                ' and running total.
                balroute(i) = tbl(i + 1, balroute(i + 1) + 1, bestpath(i + 1) + 1, tot(i + 1) + 10)
                bestpath(i) = tbr(i + 1, balroute(i + 1) + 1, bestpath(i + 1) + 1, tot(i + 1) + 10)
                tot(i) = tbs(i + 1, balroute(i + 1) + 1, bestpath(i + 1) + 1, tot(i + 1) + 10)
                ctr = ctr + 1
            Loop

            'UPDATE
            For i = 1 To 100
                sample(i) = sample(i) + (balroute(i) * t)
                rsample(i) = rsample(i) + bestpath(i) * t
            Next i

            c = 0

            For i = 1 To 100
                ' Moves are -1, 0 or 1, so c counts the value changes made this round.
                c = c + Math.Pow(balroute(i), 2) + Math.Pow(bestpath(i), 2) 'CHECKING SUM OF SQUARES
            Next i

            ' Fewer than 5 changes halve t; from 0.01, seven halvings fall below 0.0001, and
            ' setting ct past 1000 ends the rounds.
            If c < 5 Then t = t / 2
            If t < 0.0001 Then ct = 10000

        Next ct

        For i = 1 To 99
            z = sample(i + 1) - sample(i)
            k = rsample(i + 1) - rsample(i)
            ' Slopes between neighbours: z=0.01, k=0.02 gives 0.5; where k is not positive the
            ' entry stays 0.
            If k > 0 Then tsrate(i) = 1 - z / k

        Next i

        Dim g As Graphics = PictureBox1.CreateGraphics
        Dim pr, ts1, pr1, ts2 As Single

        For i = 1 To 98
            pr = 100 * rsample(i)
            ts1 = 100 * rsample(i + 1)
            ' Screen y grows downward, so a rate of 1 plots at y=0 and a rate of 0 at y=100.
            pr1 = 100 - 100 * tsrate(i)
            ts2 = 100 - 100 * tsrate(i + 1)

            g.DrawLine(Pens.Red, pr, pr1, ts1, ts2)

        Next i

        ' Horizontal axis at the rate-0 level, vertical axis at x=0.
        g.DrawLine(Pens.Black, 0, 100, 300, 100)
        g.DrawLine(Pens.Black, 0, 0, 0, 200)
        g.Dispose()


    End Sub


End Class
