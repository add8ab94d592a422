' Stand-in Monkey SDK module (stubs/monkey): imported by every program.
Strict

Import monkey.lang
Import monkey.math
Import monkey.list
