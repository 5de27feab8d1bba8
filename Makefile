# make test: builds WelnoRix and runs its tests; make run: builds and starts WelnoRix.
XVFB := $(if $(DISPLAY),,xvfb-run -a)
OUT := src/bin/Debug/net48

test:
	$(XVFB) dotnet test tests

run:
	dotnet build src
	cd $(OUT) && MONO_IOMAP=all $(XVFB) mono WelnoRix.exe

.PHONY: test run
