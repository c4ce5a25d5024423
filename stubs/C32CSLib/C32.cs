namespace C32CSLib { }
