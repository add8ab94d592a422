' Stand-in Monkey SDK module (stubs/monkey): the application base class of a game.
Strict

Global updateRate:Int

#rem monkeydoc
The base class of a game: extend it and override its methods.
#end
Class App
	#rem monkeydoc
	Called once when the game starts.
	#end
	Method OnCreate:Int()
		Return 0
	End

	#rem monkeydoc
	Called at the update rate to move the game on.
	#end
	Method OnUpdate:Int()
		Return 0
	End

	#rem monkeydoc
	Called to draw the game.
	#end
	Method OnRender:Int()
		Return 0
	End
End

#rem monkeydoc
Sets how many times a second OnUpdate is called.
#end
Function SetUpdateRate:Void(hertz:Int)
	updateRate = hertz
End
