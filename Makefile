# make test: builds the stand-ins in stubs/, the program and its tests, and runs the tests.
# make run:  starts the program (make run ARGS=/lc for the communication log).
# Both run under Mono with the stand-ins, and under xvfb-run where there is no display.
STUBS := $(CURDIR)/stubs
XUNIT ?= $(HOME)/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
WITH_STUBS := LD_LIBRARY_PATH=$(STUBS) LD_PRELOAD=$(STUBS)/libptymodem.so MONO_IOMAP=all \
	$(if $(DISPLAY),,xvfb-run -a)

build:
	$(MAKE) -C stubs
	dotnet build tests -c Release

test: build
	MILKUNIT=$(STUBS)/milkunit $(WITH_STUBS) mono $(XUNIT) tests/bin/Release/net48/MilkChk.Tests.dll -parallel none

run: build
	$(WITH_STUBS) mono src/bin/Release/net48/MilkChk.exe $(ARGS)

.PHONY: build test run
