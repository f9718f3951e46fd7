-- The role that the ODBC data sources and the web application log in as.
CREATE ROLE kokuho LOGIN PASSWORD 'YOUR_DB_PASSWORD';
