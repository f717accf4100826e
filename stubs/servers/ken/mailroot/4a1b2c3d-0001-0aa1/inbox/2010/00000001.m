From: kunde@example.org
To: anna@firma.example
Subject: Rechnung 2010
Date: Mon, 4 Jan 2010 10:00:00 +0100

Anbei.
