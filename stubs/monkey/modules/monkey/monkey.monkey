' Stand-in Monkey SDK module (stubs/monkey): imported by every program.
Strict

Import monkey.math
Import monkey.list
