' Stand-in Monkey SDK module (stubs/monkey): the game framework.
Strict

Import mojo.app
