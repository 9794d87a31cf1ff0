# Sourced by the start and test commands: how the program reaches the stand-ins under Mono.
export MONO_IOMAP=all
export http_proxy=http://127.0.0.1:3128 https_proxy=http://127.0.0.1:3128 no_proxy=127.0.0.1,localhost
