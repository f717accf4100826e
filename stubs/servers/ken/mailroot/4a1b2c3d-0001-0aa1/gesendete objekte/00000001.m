From: anna@firma.example
To: anna@firma.example
Subject: Angebot
Date: Mon, 4 Jan 2010 10:00:00 +0100

Wie besprochen.
