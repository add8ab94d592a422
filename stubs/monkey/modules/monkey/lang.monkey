' Stand-in Monkey SDK module (stubs/monkey): the language's own module.
Strict

#rem monkeydoc
Returns a string made of a text repeated a number of times.
#end
Function Replicate:String(text:String, count:Int)
	Local result:String = ""
	For Local i:Int = 1 To count
		result += text
	Next
	Return result
End
