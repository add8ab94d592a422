' Stand-in Monkey SDK module (stubs/monkey): small math helpers.
Strict

#rem monkeydoc
Returns the absolute value of a number.
#end
Function Abs:Int(x:Int)
	If x < 0 Then Return -x
	Return x
End

#rem monkeydoc
Returns the smaller of two numbers.
#end
Function Min:Int(x:Int, y:Int)
	If x < y Then Return x
	Return y
End

#rem monkeydoc
Returns the larger of two numbers.
#end
Function Max:Int(x:Int, y:Int)
	If x > y Then Return x
	Return y
End

#rem monkeydoc
Keeps a number between a low and a high bound.
#end
Function Clamp:Int(x:Int, low:Int, high:Int)
	Return Min(Max(x, low), high)
End
