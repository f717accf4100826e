From: chef@firma.example
To: anna@firma.example
Subject: Termin
Date: Mon, 4 Jan 2010 10:00:00 +0100

Morgen um 9.
