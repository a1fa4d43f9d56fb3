Imports System

''' <summary>
''' Estimates a girth from two radii by scaling their sum with a coefficient looked up from a fixed
''' table keyed by the ratio of the radii. getGirth divides the first argument by the second, rounds
''' the result to two decimals and passes it to getCoefficient, which maps each ratio from 0.01 to
''' 1.00 in steps of 0.01 to one Single constant. The table falls steadily as the ratio rises, so
''' the smaller the first radius is relative to the second, the larger the multiplier. Any ratio off
''' that grid yields a coefficient of 0 and so a girth of 0. Both methods are shared and keep no
''' state.
''' </summary>
Public Class Ellips
    ''' <summary>
    ''' Returns the table constant for the ratio rounded to two decimals, or 0 when no case matches;
    ''' callers may pass an unrounded ratio because the rounding also happens here.
    ''' </summary>
    Public Shared Function getCoefficient(r2R As Single) As Single
        Dim coefficient As Single = 0
        ' Math.Round uses the Double overload with the default round-half-to-even rule, and the
        ' result is narrowed back to Single so that it compares equal to the Single case literals;
        ' for example, 0.304 becomes 0.3 and hits the 0.3F case, giving 3.373777.
        Dim num As Single = Math.Round(r2R, 2)
        ' Matching is by exact equality, so only the 100 grid values hit a case; 0, negative
        ' values, values above 1.0, infinity and NaN all fall through to Case Else.
        Select Case num
            Case 0.01F
                coefficient = 3.9614835F
            Case 0.02F
                coefficient = 3.9253325F
            Case 0.03F
                coefficient = 3.8911743F
            Case 0.04F
                coefficient = 3.8587916F
            Case 0.05F
                coefficient = 3.8280244F
            Case 0.06F
                coefficient = 3.7987437F
            Case 0.07F
                coefficient = 3.7708411F
            Case 0.08F
                coefficient = 3.7442234F
            Case 0.09F
                coefficient = 3.718808F
            Case 0.1F
                coefficient = 3.694522F
            Case 0.11F
                coefficient = 3.6712992F
            Case 0.12F
                coefficient = 3.6490796F
            Case 0.13F
                coefficient = 3.627808F
            Case 0.14F
                coefficient = 3.607435F
            Case 0.15F
                coefficient = 3.5879133F
            Case 0.16F
                coefficient = 3.5692003F
            Case 0.17F
                coefficient = 3.5512557F
            Case 0.18F
                coefficient = 3.5340428F
            Case 0.19F
                coefficient = 3.5175264F
            Case 0.2F
                coefficient = 3.5016742F
            Case 0.21F
                coefficient = 3.4864554F
            Case 0.22F
                coefficient = 3.4718418F
            Case 0.23F
                coefficient = 3.457806F
            Case 0.24F
                coefficient = 3.444323F
            Case 0.25F
                coefficient = 3.4313688F
            Case 0.26F
                coefficient = 3.4189205F
            Case 0.27F
                coefficient = 3.406957F
            Case 0.28F
                coefficient = 3.3954577F
            Case 0.29F
                coefficient = 3.3844037F
            Case 0.3F
                coefficient = 3.373777F
            Case 0.31F
                coefficient = 3.36356F
            Case 0.32F
                coefficient = 3.3537364F
            Case 0.33F
                coefficient = 3.3442905F
            Case 0.34F
                coefficient = 3.3352077F
            Case 0.35F
                coefficient = 3.3264737F
            Case 0.36F
                coefficient = 3.3180752F
            Case 0.37F
                coefficient = 3.3099992F
            Case 0.38F
                coefficient = 3.3022337F
            Case 0.39F
                coefficient = 3.294767F
            Case 0.4F
                coefficient = 3.2875874F
            Case 0.41F
                coefficient = 3.2806852F
            Case 0.42F
                coefficient = 3.2740495F
            Case 0.43F
                coefficient = 3.2676709F
            Case 0.44F
                coefficient = 3.26154F
            Case 0.45F
                coefficient = 3.2556477F
            Case 0.46F
                coefficient = 3.249986F
            Case 0.47F
                coefficient = 3.2445462F
            Case 0.48F
                coefficient = 3.2393208F
            Case 0.49F
                coefficient = 3.2343018F
            Case 0.5F
                coefficient = 3.2294827F
            Case 0.51F
                coefficient = 3.2248561F
            Case 0.52F
                coefficient = 3.2204158F
            Case 0.53F
                coefficient = 3.2161548F
            Case 0.54F
                coefficient = 3.2120676F
            Case 0.55F
                coefficient = 3.208148F
            Case 0.56F
                coefficient = 3.2043905F
            Case 0.57F
                coefficient = 3.2007895F
            Case 0.58F
                coefficient = 3.1973398F
            Case 0.59F
                coefficient = 3.1940365F
            Case 0.6F
                coefficient = 3.1908748F
            Case 0.61F
                coefficient = 3.18785F
            Case 0.62F
                coefficient = 3.1849575F
            Case 0.63F
                coefficient = 3.1821933F
            Case 0.64F
                coefficient = 3.1795528F
            Case 0.65F
                coefficient = 3.1770325F
            Case 0.66F
                coefficient = 3.1746283F
            Case 0.67F
                coefficient = 3.172336F
            Case 0.68F
                coefficient = 3.1701531F
            Case 0.69F
                coefficient = 3.1680753F
            Case 0.7F
                coefficient = 3.1660993F
            Case 0.71F
                coefficient = 3.1642225F
            Case 0.72F
                coefficient = 3.162441F
            Case 0.73F
                coefficient = 3.1607523F
            Case 0.74F
                coefficient = 3.1591535F
            Case 0.75F
                coefficient = 3.1576416F
            Case 0.76F
                coefficient = 3.1562142F
            Case 0.77F
                coefficient = 3.1548684F
            Case 0.78F
                coefficient = 3.153602F
            Case 0.79F
                coefficient = 3.152412F
            Case 0.8F
                coefficient = 3.1512964F
            Case 0.81F
                coefficient = 3.150253F
            Case 0.82F
                coefficient = 3.1492796F
            Case 0.83F
                coefficient = 3.148374F
            Case 0.84F
                coefficient = 3.1475341F
            Case 0.85F
                coefficient = 3.146758F
            Case 0.86F
                coefficient = 3.1460438F
            Case 0.87F
                coefficient = 3.1453896F
            Case 0.88F
                coefficient = 3.1447933F
            Case 0.89F
                coefficient = 3.1442537F
            Case 0.9F
                coefficient = 3.1437685F
            Case 0.91F
                coefficient = 3.1433368F
            Case 0.92F
                coefficient = 3.1429563F
            Case 0.93F
                coefficient = 3.1426258F
            Case 0.94F
                coefficient = 3.142344F
            Case 0.95F
                coefficient = 3.1421092F
            Case 0.96F
                coefficient = 3.1419199F
            Case 0.97F
                coefficient = 3.141775F
            Case 0.98F
                coefficient = 3.1416728F
            Case 0.99F
                coefficient = 3.1416125F
            Case 1.0F
                coefficient = 3.1415927F
            ' Zero stands for "no coefficient", so a caller can tell an out-of-range ratio from a
            ' real result only by checking for 0.
            Case Else
                coefficient = 0
        End Select
        Return coefficient
    End Function

    ''' <summary>
    ''' Expects the first radius to be no larger than the second; swapping the arguments gives a
    ''' ratio above 1 and therefore a girth of 0.
    ''' </summary>
    Public Shared Function getGirth(E1r As Single, E2R As Single) As Single
        Dim girth As Single = 0
        ' With E1r = 3 and E2R = 10 the ratio is 0.3. When E2R is 0, Single division returns
        ' infinity or NaN instead of throwing, and both map to coefficient 0.
        Dim num As Single = Math.Round(E1r / E2R, 2)
        ' Continuing the example, 3.373777 * (3 + 10) gives about 43.86; because the ratio is
        ' rounded, pairs of radii whose ratios differ slightly share one coefficient.
        girth = getCoefficient(num) * (E1r + E2R)
        Return girth
    End Function

End Class
