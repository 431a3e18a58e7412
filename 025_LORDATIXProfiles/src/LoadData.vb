Imports LORDATIX.Common
