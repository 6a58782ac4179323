# `make test` builds both programs, the stand-ins in stubs/ and the tests, then runs the tests.
# `make run-evrivik` / `make run-rensafen` start a program under Mono (see README.md).
NUGET_PACKAGES ?= $(HOME)/.nuget/packages
XUNIT := $(NUGET_PACKAGES)/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
EVR := 002_EVRIVIK/src/bin/Debug/net48
RF := 001_RensaFen/src/bin/Debug/net48
TEST_DLLS := tests/EVRIVIK.Tests/bin/Debug/net48/EVRIVIK.Tests.dll tests/RensaFen.Tests/bin/Debug/net48/RensaFen.Tests.dll
MONO := MONO_IOMAP=all xvfb-run -a mono

build:
	dotnet build 002_EVRIVIK/src/EVRIVIK.vbproj
	sh stubs/evrivik/layout-tp 002_EVRIVIK/src/Module1.vb $(EVR)
	dotnet build 001_RensaFen/src/RensaFen.vbproj
	$(MAKE) -C stubs OUT=$(CURDIR)/$(RF)
	dotnet build tests/EVRIVIK.Tests/EVRIVIK.Tests.vbproj
	dotnet build tests/RensaFen.Tests/RensaFen.Tests.vbproj

test: build
	$(MONO) $(XUNIT) $(TEST_DLLS) -noshadow -parallel none -xml test-results.xml; \
	status=$$?; \
	python3 -c "import xml.etree.ElementTree as E; a=E.parse('test-results.xml').getroot().findall('assembly'); \
	print('%d passed, %d failed' % (sum(int(x.get('passed')) for x in a), sum(int(x.get('failed')) + int(x.get('errors', 0)) for x in a)))"; \
	exit $$status

run-evrivik: build
	cd $(EVR) && PATH="$(CURDIR)/stubs/path:$$PATH" $(MONO) EVRIVIK.exe

run-rensafen: build
	cd $(RF) && PATH="$(CURDIR)/stubs/path:$$PATH" $(MONO) RensaFen.exe

.PHONY: build test run-evrivik run-rensafen
