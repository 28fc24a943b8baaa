# Builds the library and the tests, then runs the tests (WinForms needs an X display: xvfb-run -a make).
test:
	dotnet test tests
