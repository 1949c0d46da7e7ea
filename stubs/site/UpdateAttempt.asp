01/01/2020
Stand-in licence server: its answer to UpdateAttempt.asp names, on its first line, a licence expiry date in the past, so it always refuses.
