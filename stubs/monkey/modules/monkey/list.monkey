' Stand-in Monkey SDK module (stubs/monkey): a growing list of values.
Strict

#rem monkeydoc
A list of values that grows as items are added.
#end
Class List<T>
	Field items:T[]
	Field length:Int

	#rem monkeydoc
	Adds a value at the end of the list.
	#end
	Method AddLast:Void(value:T)
		If length = items.Length Then items = items.Resize(length * 2 + 4)
		items[length] = value
		length += 1
	End

	#rem monkeydoc
	Returns how many values the list holds.
	#end
	Method Count:Int()
		Return length
	End

	#rem monkeydoc
	Removes every value.
	#end
	Method Clear:Void()
		length = 0
	End
End
