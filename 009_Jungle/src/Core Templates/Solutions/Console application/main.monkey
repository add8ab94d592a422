Strict

Function Main:Int()
	Print "Hello world!"
	Return 0
End
