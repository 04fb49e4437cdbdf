# make test: builds the native stand-ins (stubs/), the whole solution, and runs every test under Mono.
NUGET := $(shell dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
XUNIT := $(NUGET)xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
TESTS := tests/CSharpTests/bin/Release/net48/CSharpTests.dll tests/VBTests/bin/Release/net48/VBTests.dll

# A registry of its own for the run (007 registers file types). Judged by the runner's results file: Mono may exit non-zero while shutting down after all tests ran.
test: build
	rm -f tests/results.xml
	MONO_IOMAP=all TEMP=$${TEMP:-/tmp} MONO_REGISTRY_PATH=$$(mktemp -d) xvfb-run -a -s "-screen 0 1024x768x24" mono $(XUNIT) $(TESTS) -noappdomain -parallel none -xml tests/results.xml || true
	@test -f tests/results.xml || { echo "no test results"; exit 1; }
	@grep -o '<assembly [^>]*' tests/results.xml | awk -F'"' '{ for (i = 1; i < NF; i += 2) { \
	  if ($$i ~ / passed=$$/) p += $$(i+1); if ($$i ~ / (failed|errors)=$$/) f += $$(i+1) } } \
	  END { printf "%d passed, %d failed\n", p, f; exit (f > 0 || p == 0) }'

build: native
	dotnet build Suite.sln -c Release

native:
	for d in stubs/*/; do if [ -f $$d/Makefile ]; then $(MAKE) -C $$d || exit 1; fi; done

.PHONY: test build native
