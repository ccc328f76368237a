Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.IO

Namespace App.Caching
Partial Friend NotInheritable Class HardwareIdentifier
    Partial Private NotInheritable Class BigIntegerAlgorithms
        Shared Function DivideByUInt32(ByVal value As BigUnsigned, ByVal divisor As UInt32) As BigUnsigned
            Dim quotient As New BigUnsigned(Sign.Positive, value.DataLength)

            Dim remainder As UInt64 = 0

            Dim index As Int32 = CType(value.DataLength, Int32)
            While index > 0
                index -= 1
                ' Invariant: remainder < divisor before the shift, so remainder << 32 plus one
                ' word still fits in 64 bits. Example: words {5, 1} (2^32 + 5) divided by 3 gives
                ' quotient 1431655767 and remainder 0.
                remainder = remainder << 32
                remainder = remainder Or value.Data(index)
                quotient.Data(index) = CType(remainder \ CType(divisor, UInt64), UInt32)
                remainder = remainder Mod CType(divisor, UInt64)
            End While

            quotient.Normalize()

            Return quotient
        End Function
        Shared Function DivRemByUInt32(ByVal value As BigUnsigned, ByVal divisor As UInt32) As BigUnsigned()
            Dim quotient As New BigUnsigned(Sign.Positive, value.DataLength)

            Dim remainder As UInt64 = 0

            Dim index As UInt32 = value.DataLength
            While index > 0UI
                index -= 1UI
                remainder = remainder << 32
                remainder = remainder Or value.Data(index)
                quotient.Data(index) = CType(remainder \ CType(divisor, UInt64), UInt32)
                remainder = remainder Mod CType(divisor, UInt64)
            End While

            quotient.Normalize()


            ' The remainder is below the 32-bit divisor, so the narrowing conversion loses
            ' nothing. The result is {quotient, remainder}.
            Dim remainderValue As BigUnsigned = CType(CType(remainder, UInt32), BigUnsigned)

            Dim results() As BigUnsigned = {quotient, remainderValue}

            Return results
        End Function
        Shared Function DivideLong(ByVal dividend As BigUnsigned, ByVal divisor As BigUnsigned) As BigUnsigned()
            ' Dividend smaller than divisor: quotient 0, and the remainder is a copy of the
            ' dividend.
            If Compare(dividend, divisor) = Sign.Negative Then
                Dim trivial() As BigUnsigned = {CType(0, BigUnsigned), New BigUnsigned(dividend)}

                Return trivial
            End If

            dividend.Normalize()
            divisor.Normalize()

            ' Single-word divisors take the short path, which also needs no second divisor word.
            If divisor.DataLength = 1UI Then
                Return DivRemByUInt32(dividend, divisor.Data(0))
            End If

            ' One extra word holds the bits that the normalising shift pushes out of the dividend.
            Dim remainderLength As UInt32 = dividend.DataLength + 1UI
            Dim divisorLength As Int32 = CType(divisor.DataLength, Int32) + 1

            '最高的32位目位为1，所以避免负数
            Dim mask As UInt32 = 2147483648UI
            Dim topWord As UInt32 = divisor.Data(divisor.DataLength - 1UI)
            Dim shift As Int32 = 0
            Dim resultPosition As Int32 = CType(dividend.DataLength - divisor.DataLength, Int32)

            ' Count leading zero bits of the divisor's top word. For example, 0x00010000 gives
            ' shift 15. Shifting both operands by this amount sets the divisor's top bit without
            ' changing the quotient.
            While mask <> 0UI AndAlso (topWord And mask) = 0UI
                shift += 1
                mask >>= 1
            End While

            Dim quotient As BigUnsigned = New BigUnsigned(Sign.Positive, dividend.DataLength - divisor.DataLength + 1UI)
            Dim remainder As BigUnsigned = dividend << shift
            Dim remainderData() As UInt32 = remainder.Data

            divisor <<= shift
            ' One quotient word is produced per step, from the highest position down.
            Dim stepsLeft As Int32 = CType(remainderLength - divisor.DataLength, Int32)
            Dim position As Int32 = CType(remainderLength, Int32) - 1

            Dim firstDivisorWord As UInt32 = divisor.Data(divisor.DataLength - 1UI)
            Dim secondDivisorWord As UInt64 = divisor.Data(divisor.DataLength - 2UI)

            While stepsLeft > 0
                ' Knuth-style estimate: divide the top two remainder words by the divisor's top
                ' word. With the divisor's top bit set, this estimate is at most two too high.
                Dim dividendPart As UInt64 = (CType(remainderData(position), UInt64) << 32) + remainderData(position - 1)
                Dim estimate As UInt64 = dividendPart \ CType(firstDivisorWord, UInt64)
                Dim estimateRemainder As UInt64 = dividendPart Mod CType(firstDivisorWord, UInt64)

                Do
                    ' Test the estimate against the second divisor word and the third remainder
                    ' word. 4294967296 is the base 2^32, and a digit can never reach it. Each pass
                    ' lowers the estimate by one. The loop stops once the corrected remainder no
                    ' longer fits in 32 bits, because the test can then no longer fail.
                    If estimate <> 4294967296UL AndAlso estimate * secondDivisorWord <= (estimateRemainder << 32) + remainderData(position - 2) Then
                        Exit Do
                    End If

                    estimate -= 1UL
                    estimateRemainder += firstDivisorWord
                Loop While estimateRemainder < 4294967296UL

                Dim divisorIndex As UInt32 = 0
                Dim targetIndex As Int32 = position - divisorLength + 1
                Dim carry As UInt64 = 0
                Dim digit As UInt32 = CType(estimate, UInt32)

                ' Multiply the divisor by the digit and subtract it from the remainder window in
                ' one pass. A result word larger than its previous value means the subtraction
                ' wrapped, so one more is borrowed from the next word.
                Do
                    carry += CType(divisor.Data(divisorIndex), UInt64) * CType(digit, UInt64)
                    Dim previousWord As UInt32 = remainderData(targetIndex)
                    remainderData(targetIndex) = CType((CType(previousWord, UInt64) + 4294967296UL - (carry And &HFFFFFFFFUL)) And &HFFFFFFFFUL, UInt32)
                    carry >>= 32

                    If remainderData(targetIndex) > previousWord Then
                        carry += 1UL
                    End If

                    divisorIndex += 1UI
                    targetIndex += 1
                Loop While divisorIndex < divisorLength

                targetIndex = position - divisorLength + 1
                divisorIndex = 0

                ' A leftover borrow means the digit was still one too large. This is rare after
                ' the two-word test. Add the divisor back once and lower the digit.
                If carry <> 0UL Then
                    digit -= 1UI
                    Dim sum As UInt64 = 0
                    Do
                        sum = CType(remainderData(targetIndex), UInt64) + CType(divisor.Data(divisorIndex), UInt64) + sum
                        remainderData(targetIndex) = CType(sum And &HFFFFFFFFUL, UInt32)
                        sum >>= 32
                        divisorIndex += 1UI
                        targetIndex += 1
                    Loop While divisorIndex < divisorLength
                End If

                quotient.Data(resultPosition) = digit
                resultPosition -= 1
                position -= 1
                stepsLeft -= 1
            End While

            quotient.Normalize()
            remainder.Normalize()

            Dim results() As BigUnsigned = {quotient, remainder}
            Dim output() As BigUnsigned = results

            ' The remainder was computed on shifted operands, so shift it back. The quotient needs
            ' no correction.
            If shift <> 0 Then
                output(1) >>= shift
            End If

            Return output
        End Function

        Shared Function ShiftLeftBits(ByVal value As BigUnsigned, ByVal shiftBits As Int32) As BigUnsigned
            If shiftBits = 0 Then
                Return New BigUnsigned(value, value.DataLength + CType(1, UInt32))
            End If

            ' Split the shift into whole words (>> 5) and remaining bits (And 31). Example: 37
            ' gives 1 word and 5 bits.
            Dim wordShift As Int32 = shiftBits >> 5
            shiftBits = shiftBits And 31

            ' One extra word receives the bits carried out of the top word.
            Dim result As New BigUnsigned(Sign.Positive, value.DataLength + CType(1, UInt32) + CType(wordShift, UInt32))

            Dim index As UInt32 = 0
            Dim length As UInt32 = value.DataLength

            ' Whole-word shifts are copied separately. A .NET shift count is taken mod 32, so word
            ' >> (32 - 0) would return the word itself instead of 0.
            If shiftBits = 0 Then
                While index < length
                    result.Data(index + CType(wordShift, UInt32)) = value.Data(index)
                    index += 1UI
                End While
            Else
                Dim word As UInt32 = 0
                Dim carry As UInt32 = 0

                While index < length
                    word = value.Data(index)
                    result.Data(index + CType(wordShift, UInt32)) = (word << shiftBits) Or carry
                    carry = word >> (32 - shiftBits)
                    index += 1UI
                End While

                ' The bits shifted out of the top source word go into the extra word.
                result.Data(index + CType(wordShift, UInt32)) = carry
            End If

            result.Normalize()
            Return result
        End Function
        Shared Function ShiftRightBits(ByVal value As BigUnsigned, ByVal shiftBits As Int32) As BigUnsigned
            If shiftBits = 0 Then
                Return New BigUnsigned(value)
            End If

            Dim wordShift As Int32 = shiftBits >> 5
            Dim bitShift As Int32 = shiftBits And 31
            Dim result As New BigUnsigned(Sign.Positive, value.DataLength - CType(wordShift, UInt32) + CType(1, UInt32))

            Dim index As UInt32 = CType(result.Data.Length - 1, UInt32)

            ' Same separation as the left shift: a 32-bit shift count would wrap to 0.
            If bitShift = 0 Then
                While index > 0UI
                    index -= 1UI
                    result.Data(index) = value.Data(index + CType(wordShift, UInt32))
                End While
            Else
                Dim word As UInt32 = 0UI
                Dim carry As UInt32 = 0UI
                While index > 0UI
                    index -= 1UI
                    word = value.Data(index + CType(wordShift, UInt32))
                    result.Data(index) = (word >> shiftBits) Or carry
                    carry = word << (32 - shiftBits)
                End While
            End If

            result.Normalize()
            Return result
        End Function
        Shared Function MultiplyByUInt32(ByVal value As BigUnsigned, ByVal multiplier As UInt32) As BigUnsigned
            Dim result As New BigUnsigned(Sign.Positive, value.DataLength + CType(1, UInt32))

            Dim index As UInt32 = 0
            Dim carry As UInt64 = 0

            Do
                ' A 32x32 product plus a 32-bit carry is at most 2^64 - 1, so the 64-bit
                ' accumulator never overflows.
                carry += value.Data(index) * CType(multiplier, UInt64)
                result.Data(index) = CType(carry And &HFFFFFFFFUL, UInt32)
                carry >>= 32
                index += 1UI
            Loop While index < value.DataLength

            result.Data(index) = CType(carry, UInt32)
            result.Normalize()
            Return result
        End Function

        ''' <summary>
        ''' Schoolbook multiply that adds into result rather than overwriting it. Result needs
        ''' countA + countB words from resultStart and normally starts zeroed. Zero words of factorA
        ''' are skipped because they add nothing.
        ''' </summary>
        Shared Sub MultiplyAccumulateSpan(ByVal factorA() As UInt32, ByVal startA As UInt32, ByVal countA As UInt32, ByVal factorB() As UInt32, ByVal startB As UInt32, ByVal countB As UInt32, ByVal result() As UInt32, ByVal resultStart As UInt32)
            Dim indexA As UInt32 = startA
            Dim endA As UInt32 = startA + countA
            Dim endB As UInt32 = startB + countB
            Dim resultIndex As UInt32 = resultStart

            While indexA < endA
                If factorA(indexA) <> 0UI Then
                    Dim carry As UInt64 = 0
                    Dim targetIndex As UInt32 = resultIndex
                    Dim indexB As UInt32 = startB

                    While indexB < endB
                        carry += CType(factorA(indexA), UInt64) * CType(factorB(indexB), UInt64) + result(targetIndex)
                        result(targetIndex) = CType(carry And &HFFFFFFFFUL, UInt32)
                        carry >>= 32
                        indexB += 1UI
                        targetIndex += 1UI
                    End While

                    If carry <> 0UL Then
                        result(targetIndex) = CType(carry, UInt32)
                    End If
                End If

                indexA += 1UI
                resultIndex += 1UI
            End While
        End Sub
        ''' <summary>
        ''' Same as MultiplyAccumulateSpan, but words at or past resultStart + resultCount are
        ''' dropped. The low resultCount words are still exact, because low words of a product
        ''' depend only on low words of the factors.
        ''' </summary>
        Shared Sub MultiplyRangeAccumulate(ByVal factorA() As UInt32, ByVal startA As Int32, ByVal countA As Int32, ByVal factorB() As UInt32, ByVal startB As Int32, ByVal countB As Int32, ByVal result() As UInt32, ByVal resultStart As Int32, ByVal resultCount As Int32)
            Dim indexA As Int32 = startA
            Dim endA As Int32 = startA + countA
            Dim endB As Int32 = startB + countB
            Dim resultIndex As Int32 = resultStart
            Dim resultEnd As Int32 = resultStart + resultCount

            While indexA < endA
                If factorA(indexA) <> 0UI Then
                    Dim carry As UInt64 = 0
                    Dim targetIndex As Int32 = resultIndex
                    Dim indexB As Int32 = startB

                    While indexB < endB AndAlso targetIndex < resultEnd
                        carry += CType(factorA(indexA), UInt64) * CType(factorB(indexB), UInt64) + result(targetIndex)
                        result(targetIndex) = CType(carry And &HFFFFFFFFUL, UInt32)
                        carry >>= 32
                        indexB += 1
                        targetIndex += 1
                    End While

                    If carry <> 0UL AndAlso targetIndex < resultEnd Then
                        result(targetIndex) = CType(carry, UInt32)
                    End If
                End If

                indexA += 1
                resultIndex += 1
            End While
        End Sub
        ''' <summary>
        ''' Squares value in place using buffer as the target. The arrays are swapped: value takes
        ''' buffer's array, and the caller gets value's old array back for reuse. The buffer must
        ''' hold about twice value's word count.
        ''' </summary>
        Shared Sub SquareMagnitude(ByVal value As BigUnsigned, ByRef buffer() As UInt32)
            Dim target() As UInt32 = buffer

            buffer = value.Data

            Dim source() As UInt32 = value.Data
            Dim length As UInt32 = value.DataLength
            value.Data = target

            Dim targetEnd As Int32 = target.Length
            Dim clearIndex As Int32 = 0
            While clearIndex < targetEnd
                target(clearIndex) = 0UI
                clearIndex += 1
            End While

            ' First pass: every cross product a(i)*a(j) with i < j, placed at word i+j. Each
            ' appears once here and is doubled below.
            Dim sourceIndex As UInt32 = 0
            While sourceIndex < length
                If source(sourceIndex) <> 0UI Then
                    Dim carry As UInt64 = 0
                    Dim factor As UInt32 = source(sourceIndex)
                    Dim otherIndex As UInt32 = sourceIndex + 1UI
                    Dim targetIndex As UInt32 = 2UI * sourceIndex + 1UI

                    While otherIndex < length
                        carry += CType(factor, UInt64) * CType(source(otherIndex), UInt64) + target(targetIndex)
                        target(targetIndex) = CType(carry And &HFFFFFFFFUL, UInt32)
                        carry >>= 32
                        otherIndex += 1UI
                        targetIndex += 1UI
                    End While

                    If carry <> 0UL Then
                        target(targetIndex) = CType(carry, UInt32)
                    End If
                End If
                sourceIndex += 1UI
            End While

            ' Doubling the cross products by a one-bit left shift gives 2*a(i)*a(j).
            Dim bitCarry As UInt32 = 0
            Dim shiftIndex As Int32 = 0

            While shiftIndex < targetEnd
                Dim word As UInt32 = target(shiftIndex)
                target(shiftIndex) = (word << 1) Or bitCarry
                bitCarry = word >> 31
                shiftIndex += 1
            End While

            If bitCarry <> 0UI Then
                target(shiftIndex) = bitCarry
            End If

            ' Add the diagonal squares a(i)^2 at word 2i. A wrap in the upper half carries one
            ' into higher words until no word wraps to zero.
            Dim squareIndex As UInt32 = 0
            Dim diagonalIndex As UInt32 = 0

            While squareIndex < length
                Dim square As UInt64 = CType(source(squareIndex), UInt64) * CType(source(squareIndex), UInt64) + target(diagonalIndex)
                target(diagonalIndex) = CType(square And &HFFFFFFFFUL, UInt32)
                square >>= 32

                diagonalIndex += 1UI
                target(diagonalIndex) = CType((CType(target(diagonalIndex), UInt64) + square) And &HFFFFFFFFUL, UInt32)

                If target(diagonalIndex) < CType(square, UInt32) Then
                    Dim carryIndex As UInt32 = diagonalIndex + 1UI
                    target(carryIndex) = CType((CType(target(carryIndex), UInt64) + 1UL) And &HFFFFFFFFUL, UInt32)
                    While target(carryIndex) = 0UI
                        carryIndex += 1UI
                        target(carryIndex) = CType((CType(target(carryIndex), UInt64) + 1UL) And &HFFFFFFFFUL, UInt32)
                    End While
                End If

                squareIndex += 1UI
                diagonalIndex += 1UI
            End While

            ' Doubled length is the maximum a square can need. Zero high words are then trimmed,
            ' but at least one word is kept.
            value.DataLength <<= 1

            While target(CType(value.DataLength - 1UI, Int32)) = 0UI AndAlso value.DataLength > 1UI
                value.DataLength -= 1UI
            End While
        End Sub

        ''' <summary>
        ''' Euclid on full values until the smaller one fits in one word, then binary (Stein) GCD on
        ''' 32-bit words.
        ''' </summary>
        Shared Function GreatestCommonDivisor(ByVal first As BigUnsigned, ByVal second As BigUnsigned) As BigUnsigned
            Dim current As BigUnsigned = first
            Dim other As BigUnsigned = second
            Dim previous As BigUnsigned = other
            Do While current.DataLength > 1UI
                previous = current
                current = other Mod current
                other = previous
            Loop

            ' A zero remainder means the previous value divided evenly and is the GCD.
            If current = 0UI Then
                Return previous
            End If

            Dim divisorWord As UInt32 = current.Data(0)
            Dim remainderWord As UInt32 = other Mod divisorWord
            Dim commonShift As Int32 = 0

            ' Strip the common factors of two and restore them at the end. Example: 12 and 18
            ' leave remainder 6 and divisor 12, which become 3 and 6 with commonShift 1. The odd
            ' GCD 3 is then shifted back to 6.
            While ((remainderWord Or divisorWord) And 1UI) = 0UI
                remainderWord = remainderWord >> 1
                divisorWord = divisorWord >> 1
                commonShift += 1
            End While

            Do While remainderWord <> 0UI
                Do While (remainderWord And 1UI) = 0UI
                    remainderWord = remainderWord >> 1
                Loop

                Do While (divisorWord And 1UI) = 0UI
                    divisorWord = divisorWord >> 1
                Loop

                If remainderWord >= divisorWord Then
                    remainderWord = (remainderWord - divisorWord) >> 1
                Else
                    divisorWord = (divisorWord - remainderWord) >> 1
                End If
            Loop

            Return CType(divisorWord << commonShift, BigUnsigned)
        End Function

        ''' <summary>
        ''' Extended Euclid with unsigned coefficients. The two coefficients alternate so neither
        ''' goes negative. Returns 0 when no inverse exists. Example: 3 mod 7 gives coefficientA 2
        ''' and dividend 1, so the result is 7 - 2 = 5, and 3*5 = 15 ≡ 1.
        ''' </summary>
        Shared Function ModInverseUInt32(ByVal value As BigUnsigned, ByVal modulus As UInt32) As UInt32
            Dim dividend As UInt32 = modulus
            Dim divisor As UInt32 = value Mod modulus
            Dim coefficientA As UInt32 = 0
            Dim coefficientB As UInt32 = 1

            While divisor <> 0UI
                If divisor = 1UI Then
                    Return coefficientB
                End If

                coefficientA += dividend \ divisor * coefficientB
                dividend = dividend Mod divisor

                If dividend = 0UI Then
                    Exit While
                ElseIf dividend = 1UI Then
                    Return modulus - coefficientA
                End If

                coefficientB += divisor \ dividend * coefficientA
                divisor = divisor Mod dividend
            End While

            Return 0
        End Function

        ''' <summary>
        ''' Extended Euclid on big values. Coefficient updates lag two steps behind the divisions,
        ''' so the last two quotients are kept. SubtractMod keeps the coefficients reduced modulo
        ''' modulus.
        ''' </summary>
        Shared Function ModInverse(ByVal value As BigUnsigned, ByVal modulus As BigUnsigned) As BigUnsigned
            ' Single-word moduli use the 32-bit routine.
            If modulus.DataLength = 1UI Then
                Return CType(ModInverseUInt32(value, modulus.Data(0)), BigUnsigned)
            End If

            Dim coefficients() As BigUnsigned = {CType(0, BigUnsigned), CType(1, BigUnsigned)}
            Dim quotients() As BigUnsigned = New BigUnsigned(1) {}
            Dim remainders() As BigUnsigned = {CType(0, BigUnsigned), CType(0, BigUnsigned)}
            Dim stepCount As Int32 = 0
            Dim dividend As BigUnsigned = modulus
            Dim divisor As BigUnsigned = value
            Dim reducer As New ModularReducer(modulus)

            Do While divisor <> 0UI
                If stepCount > 1 Then
                    Dim nextCoefficient As BigUnsigned = reducer.SubtractMod(coefficients(0), coefficients(1) * quotients(0))
                    coefficients(0) = coefficients(1)
                    coefficients(1) = nextCoefficient
                End If

                Dim division() As BigUnsigned = DivideLong(dividend, divisor)
                quotients(0) = quotients(1)
                quotients(1) = division(0)
                remainders(0) = remainders(1)
                remainders(1) = division(1)
                dividend = divisor
                divisor = division(1)
                stepCount += 1
            Loop

            ' The last nonzero remainder is the GCD. Anything but 1 means value has no inverse
            ' modulo modulus.
            If remainders(0) <> 1UI Then
                Throw New ArithmeticException(StringTable.StringTable.GetString(15842))
            End If

            Return reducer.SubtractMod(coefficients(0), coefficients(1) * quotients(0))
        End Function
    End Class
End Class
End Namespace
