From: anna@firma.example
To: anna@firma.example
Subject: Entwurf
Date: Mon, 4 Jan 2010 10:00:00 +0100

Noch nicht fertig.
