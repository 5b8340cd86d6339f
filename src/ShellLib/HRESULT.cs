/*
 * Lists the HRESULT codes these interfaces return. NOERROR and S_OK share 0.
 */
namespace ShellLib
{
	public enum HRESULT
	{
		E_NOTIMPL = -2147467263,
		E_FAIL = -2147467259,
		E_NOINTERFACE = -2147467262,
		E_POINTER = -2147467261,
		NOERROR = 0,
		S_OK = 0,
		S_FALSE = 1
	}
}
