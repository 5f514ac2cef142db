INSERT INTO LOGININFO VALUES ('guest', 'guest');
INSERT INTO MENUINFO VALUES ('/Default.aspx', 'News', 'Default.aspx?page=news');
INSERT INTO MENUINFO VALUES ('/Default.aspx', 'Q&A', 'Default.aspx?page=qa&lang=ja');
