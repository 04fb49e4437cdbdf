# make test: builds the native stand-ins (stubs/), the whole solution, and runs every test under Mono.
NUGET := $(shell dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
XUNIT := $(NUGET)xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
TESTS := tests/CSharpTests/bin/Release/net48/CSharpTests.dll tests/VBTests/bin/Release/net48/VBTests.dll

test: build
	MONO_IOMAP=all TEMP=$${TEMP:-/tmp} xvfb-run -a mono $(XUNIT) $(TESTS) -noappdomain -parallel none

build: native
	dotnet build Suite.sln -c Release

native:
	for d in stubs/*/; do if [ -f $$d/Makefile ]; then $(MAKE) -C $$d || exit 1; fi; done

.PHONY: test build native
