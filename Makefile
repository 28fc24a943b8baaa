# Builds the stand-ins in stubs/, the library, the example and the tests, then runs the tests with the stand-ins
# loaded (WinForms needs an X display: xvfb-run -a make).
test:
	$(MAKE) -C stubs
	dotnet build example
	LD_PRELOAD=$(CURDIR)/stubs/libptymodem.so LD_LIBRARY_PATH=$(CURDIR)/stubs dotnet test tests
