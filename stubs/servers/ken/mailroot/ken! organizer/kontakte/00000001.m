From: KEN! Organizer
Subject: Erika Mustermann
MIME-Version: 1.0
Content-Type: multipart/mixed; boundary="AVM_Mime"

--AVM_Mime
Content-Type: text/x-vcard; charset="iso-8859-1"

BEGIN:VCARD
VERSION:2.1
N:Mustermann;Erika
FN:Erika Mustermann
EMAIL;INTERNET:erika@example.org
END:VCARD

--AVM_Mime
Content-Type: application/octet-stream
Content-Transfer-Encoding: base64
Content-Disposition: attachment; filename=kontakt.item

AQIBRXJpa2EgTXVzdGVybWFubgABAgFlcmlrYUBleGFtcGxlLm9yZwA=
--AVM_Mime--
